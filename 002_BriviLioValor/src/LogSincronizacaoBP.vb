' Provides business-layer access to synchronization log records on top of a BancoDeDados handle
' picked by system module. Reads ask a DAL from FabricaDeDados for a data reader and map each row
' into a LogSincronizacaoBO, turning DBNull columns into empty strings, zeros or Nothing. Writes
' hand this object's BancoDeDados to the BO through DefinirBDados and then call the BO's own
' _salvar, _incluir, _alterar or _excluir. Public methods open and close the connection around
' their work, and they open it before the permission check, which loads the user through that same
' BancoDeDados. The Friend underscore methods skip opening and closing, so their caller must
' already hold an open connection.
Imports BriviLio.Valor.Comum.Enumerador

Public Class LogSincronizacaoBP

    ''' <summary>
    ''' Event whose argument is a text describing progress for subscribers.
    ''' </summary>
    Public Event AndamentoLogSincronizacao(ByVal DsAndamento As String)

    ''' <summary>
    ''' Connection id from Contexto at the moment _LogSincronizacaoDAL was built;
    ''' LogSincronizacaoDAL compares it with the current id to decide whether the cached instance
    ''' must be rebuilt.
    ''' </summary>
    Private _idConexaoCarregada As Integer
    ''' <summary>
    ''' Lazily created SQL Server DAL instance, cached and handed out by LogSincronizacaoDAL.
    ''' </summary>
    Private _LogSincronizacaoDAL As LogSincronizacaoDALSQLServer
    ''' <summary>
    ''' Database handle shared by every method here and by each BO they create or save, so all of
    ''' them work over the same connection object.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User whose record _acessoPermitido loads through Contexto before each guarded operation.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Always throws, so the class can only be built with a module or with an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe LogSincronizacaoBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Each listed module gets its own BancoDeDados, built with that module and an empty second
    ''' argument. A module value not listed in the Select leaves _BDados as Nothing, and any later
    ''' call that touches BDados then raises a NullReferenceException.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case ModuloSistema.Administrativo
                Me._BDados = New BancoDeDados(ModuloSistema.Administrativo, "")
            Case ModuloSistema.Fiscal
                Me._BDados = New BancoDeDados(ModuloSistema.Fiscal, "")
            Case ModuloSistema.Financeiro
                Me._BDados = New BancoDeDados(ModuloSistema.Financeiro, "")
            Case ModuloSistema.Patrimonial
                Me._BDados = New BancoDeDados(ModuloSistema.Patrimonial, "")
            Case ModuloSistema.PontoDeVenda
                Me._BDados = New BancoDeDados(ModuloSistema.PontoDeVenda, "")
            Case ModuloSistema.CTe
                Me._BDados = New BancoDeDados(ModuloSistema.CTe, "")
            Case ModuloSistema.NFe
                Me._BDados = New BancoDeDados(ModuloSistema.NFe, "")
            Case ModuloSistema.Magnetico
                Me._BDados = New BancoDeDados(ModuloSistema.Magnetico, "")
            Case ModuloSistema.Contabil
                Me._BDados = New BancoDeDados(ModuloSistema.Contabil, "")
            Case ModuloSistema.Bancos
                Me._BDados = New BancoDeDados(ModuloSistema.Bancos, "")
            Case ModuloSistema.RF
                Me._BDados = New BancoDeDados(ModuloSistema.RF, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados the caller already holds, so several business objects can share one
    ''' connection object instead of each creating its own.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub


    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Each filter is passed unchanged to the DAL's _consultar. The result is a fresh list with one
    ''' BO per row, and it is empty when the reader returns no rows. The connection is opened and
    ''' closed inside this call.
    ''' </summary>
    Public Function Consultar(Optional ByVal DsChave As String = "", _
                                Optional ByVal DsEvento As String = "", _
                                Optional ByVal HrSincronizacaoInicial As Date = Nothing, _
                                Optional ByVal HrSincronizacaoFinal As Date = Nothing, _
                                Optional ByVal IdSincronizacao As Integer = 0, _
                                Optional ByVal NmTabela As String = ""
                                ) As List(Of LogSincronizacaoBO)
        Dim daFabrica As ILogSincronizacaoDAL = FabricaDeDados.FabricarLogSincronizacaoDAL
        Dim drDados As Common.DbDataReader = Nothing
        Dim oCollLogSincronizacao As New List(Of LogSincronizacaoBO)
        Dim oLogSincronizacao As LogSincronizacaoBO
        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user with Contexto._obterUsuario over this same BDados.
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            drDados = daFabrica._consultar(Me.BDados, DsChave, DsEvento, HrSincronizacaoInicial, HrSincronizacaoFinal, IdSincronizacao, NmTabela)
            ' Every row becomes a new BO bound to BDados. A NULL column becomes a default:
            ' String.Empty for text, 0 for numbers and Nothing for the two dates. For example, a
            ' row whose Nm_UsuarioDB and No_CheckSum are NULL yields NmUsuarioDB = "" and
            ' NoCheckSum = 0.
            Do While drDados.Read
                oLogSincronizacao = New LogSincronizacaoBO(Me.BDados)
                With oLogSincronizacao
                    If Not drDados("Ds_Chave") Is DBNull.Value Then
                        .DsChave = drDados("Ds_Chave")
                    Else
                        .DsChave = String.Empty
                    End If
                    If Not drDados("Ds_Evento") Is DBNull.Value Then
                        .DsEvento = drDados("Ds_Evento")
                    Else
                        .DsEvento = String.Empty
                    End If
                    If Not drDados("Hr_Sincronizacao") Is DBNull.Value Then
                        .HrSincronizacao = drDados("Hr_Sincronizacao")
                    Else
                        .HrSincronizacao = Nothing
                    End If
                    If Not drDados("Id_Sincronizacao") Is DBNull.Value Then
                        .IdSincronizacao = drDados("Id_Sincronizacao")
                    Else
                        .IdSincronizacao = 0
                    End If
                    If Not drDados("Nm_Tabela") Is DBNull.Value Then
                        .NmTabela = drDados("Nm_Tabela")
                    Else
                        .NmTabela = String.Empty
                    End If
                    If Not drDados("Nm_UsuarioDB") Is DBNull.Value Then
                        .NmUsuarioDB = drDados("Nm_UsuarioDB")
                    Else
                        .NmUsuarioDB = String.Empty
                    End If
                    If Not drDados("No_BinaryChecksum") Is DBNull.Value Then
                        .NoBinaryChecksum = drDados("No_BinaryChecksum")
                    Else
                        .NoBinaryChecksum = 0
                    End If
                    If Not drDados("Hr_Sincronizou") Is DBNull.Value Then
                        .HrSincronizou = drDados("Hr_Sincronizou")
                    Else
                        .HrSincronizou = Nothing
                    End If
                    If Not drDados("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = drDados("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                oCollLogSincronizacao.Add(oLogSincronizacao)
            Loop
        Catch ex As Exception
            ' Rethrows the caught exception; with Throw ex the stack trace restarts at this line.
            Throw ex
        Finally
            ' The connection is closed first and the reader afterwards. The reader is still
            ' Nothing if the permission check or the DAL call threw, which is why its Close is
            ' guarded.
            Me.BDados.FecharConexao()
            If Not drDados Is Nothing Then
                drDados.Close()
            End If
        End Try
        Return oCollLogSincronizacao
    End Function

    ''' <summary>
    ''' Loads one record by id, opening and closing the connection itself. An id of 0 is rejected
    ''' before any database access. The id is declared ByRef but is never reassigned here.
    ''' </summary>
    Public Function Obter(ByRef IdSincronizacao As Integer) _
                    As LogSincronizacaoBO

        If IdSincronizacao = 0 Then Throw New Exception("Erro na consulta da LogSincronizacao, não foi informado o código para pesquisa")

        Dim daFabrica As ILogSincronizacaoDAL = FabricaDeDados.FabricarLogSincronizacaoDAL

        Dim drDados As Common.DbDataReader = Nothing
        Dim oLogSincronizacao As LogSincronizacaoBO = Nothing
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drDados = daFabrica._obter(Me.BDados, IdSincronizacao)

            ' Only the first row is read; any further rows the DAL returns are ignored.
            If drDados.Read = True Then
                oLogSincronizacao = New LogSincronizacaoBO(Me.BDados)
                With oLogSincronizacao
                    If Not drDados("Ds_Chave") Is DBNull.Value Then
                        .DsChave = drDados("Ds_Chave")
                    Else
                        .DsChave = String.Empty
                    End If
                    If Not drDados("Ds_Evento") Is DBNull.Value Then
                        .DsEvento = drDados("Ds_Evento")
                    Else
                        .DsEvento = String.Empty
                    End If
                    If Not drDados("Hr_Sincronizacao") Is DBNull.Value Then
                        .HrSincronizacao = drDados("Hr_Sincronizacao")
                    Else
                        .HrSincronizacao = Nothing
                    End If
                    If Not drDados("Id_Sincronizacao") Is DBNull.Value Then
                        .IdSincronizacao = drDados("Id_Sincronizacao")
                    Else
                        .IdSincronizacao = 0
                    End If
                    If Not drDados("Nm_Tabela") Is DBNull.Value Then
                        .NmTabela = drDados("Nm_Tabela")
                    Else
                        .NmTabela = String.Empty
                    End If
                    If Not drDados("Nm_UsuarioDB") Is DBNull.Value Then
                        .NmUsuarioDB = drDados("Nm_UsuarioDB")
                    Else
                        .NmUsuarioDB = String.Empty
                    End If
                    If Not drDados("No_BinaryChecksum") Is DBNull.Value Then
                        .NoBinaryChecksum = drDados("No_BinaryChecksum")
                    Else
                        .NoBinaryChecksum = 0
                    End If
                    If Not drDados("Hr_Sincronizou") Is DBNull.Value Then
                        .HrSincronizou = drDados("Hr_Sincronizou")
                    Else
                        .HrSincronizou = Nothing
                    End If
                    If Not drDados("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = drDados("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' Assigning to the function name sets the return value. When Read returns False
                ' this line is skipped and the function ends returning Nothing.
                Obter = oLogSincronizacao
            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not drDados Is Nothing Then
                drDados.Close()
            End If
        End Try


    End Function


    ''' <summary>
    ''' Same query and row mapping as Consultar, except that the connection is neither opened nor
    ''' closed here. BDados must already be open, for example when another method is working inside
    ''' its own connection or transaction.
    ''' </summary>
    Friend Function _consultar(Optional ByVal DsChave As String = "", _
                                Optional ByVal DsEvento As String = "", _
                                Optional ByVal HrSincronizacaoInicial As Date = Nothing, _
                                Optional ByVal HrSincronizacaoFinal As Date = Nothing, _
                                Optional ByVal IdSincronizacao As Integer = 0, _
                                Optional ByVal NmTabela As String = ""
                                ) As List(Of LogSincronizacaoBO)
        Dim daFabrica As ILogSincronizacaoDAL = FabricaDeDados.FabricarLogSincronizacaoDAL
        Dim drDados As Common.DbDataReader = Nothing
        Dim oCollLogSincronizacao As New List(Of LogSincronizacaoBO)
        Dim oLogSincronizacao As LogSincronizacaoBO
        Try
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            drDados = daFabrica._consultar(Me.BDados, DsChave, DsEvento, HrSincronizacaoInicial, HrSincronizacaoFinal, IdSincronizacao, NmTabela)
            Do While drDados.Read
                oLogSincronizacao = New LogSincronizacaoBO(Me.BDados)
                With oLogSincronizacao
                    If Not drDados("Ds_Chave") Is DBNull.Value Then
                        .DsChave = drDados("Ds_Chave")
                    Else
                        .DsChave = String.Empty
                    End If
                    If Not drDados("Ds_Evento") Is DBNull.Value Then
                        .DsEvento = drDados("Ds_Evento")
                    Else
                        .DsEvento = String.Empty
                    End If
                    If Not drDados("Hr_Sincronizacao") Is DBNull.Value Then
                        .HrSincronizacao = drDados("Hr_Sincronizacao")
                    Else
                        .HrSincronizacao = Nothing
                    End If
                    If Not drDados("Id_Sincronizacao") Is DBNull.Value Then
                        .IdSincronizacao = drDados("Id_Sincronizacao")
                    Else
                        .IdSincronizacao = 0
                    End If
                    If Not drDados("Nm_Tabela") Is DBNull.Value Then
                        .NmTabela = drDados("Nm_Tabela")
                    Else
                        .NmTabela = String.Empty
                    End If
                    If Not drDados("Nm_UsuarioDB") Is DBNull.Value Then
                        .NmUsuarioDB = drDados("Nm_UsuarioDB")
                    Else
                        .NmUsuarioDB = String.Empty
                    End If
                    If Not drDados("No_BinaryChecksum") Is DBNull.Value Then
                        .NoBinaryChecksum = drDados("No_BinaryChecksum")
                    Else
                        .NoBinaryChecksum = 0
                    End If
                    If Not drDados("Hr_Sincronizou") Is DBNull.Value Then
                        .HrSincronizou = drDados("Hr_Sincronizou")
                    Else
                        .HrSincronizou = Nothing
                    End If
                    If Not drDados("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = drDados("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                oCollLogSincronizacao.Add(oLogSincronizacao)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection is left in whatever state the caller gave
            ' it.
            If Not drDados Is Nothing Then
                drDados.Close()
            End If
        End Try
        Return oCollLogSincronizacao
    End Function


    ''' <summary>
    ''' Same lookup as Obter but over a connection the caller has already opened. It returns Nothing
    ''' when no row matches, and it rejects an id of 0 before touching the DAL.
    ''' </summary>
    Friend Function _obter(ByRef IdSincronizacao As Integer) _
                    As LogSincronizacaoBO

        If IdSincronizacao = 0 Then Throw New Exception("Erro na consulta da LogSincronizacao, não foi informado o código para pesquisa")

        Dim daFabrica As ILogSincronizacaoDAL = FabricaDeDados.FabricarLogSincronizacaoDAL

        Dim drDados As Common.DbDataReader = Nothing
        Dim oLogSincronizacao As LogSincronizacaoBO = Nothing
        Try
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            drDados = daFabrica._obter(Me.BDados, IdSincronizacao)
            If drDados.Read = True Then
                oLogSincronizacao = New LogSincronizacaoBO(Me.BDados)
                With oLogSincronizacao
                    If Not drDados("Ds_Chave") Is DBNull.Value Then
                        .DsChave = drDados("Ds_Chave")
                    Else
                        .DsChave = String.Empty
                    End If
                    If Not drDados("Ds_Evento") Is DBNull.Value Then
                        .DsEvento = drDados("Ds_Evento")
                    Else
                        .DsEvento = String.Empty
                    End If
                    If Not drDados("Hr_Sincronizacao") Is DBNull.Value Then
                        .HrSincronizacao = drDados("Hr_Sincronizacao")
                    Else
                        .HrSincronizacao = Nothing
                    End If
                    If Not drDados("Id_Sincronizacao") Is DBNull.Value Then
                        .IdSincronizacao = drDados("Id_Sincronizacao")
                    Else
                        .IdSincronizacao = 0
                    End If
                    If Not drDados("Nm_Tabela") Is DBNull.Value Then
                        .NmTabela = drDados("Nm_Tabela")
                    Else
                        .NmTabela = String.Empty
                    End If
                    If Not drDados("Nm_UsuarioDB") Is DBNull.Value Then
                        .NmUsuarioDB = drDados("Nm_UsuarioDB")
                    Else
                        .NmUsuarioDB = String.Empty
                    End If
                    If Not drDados("No_BinaryChecksum") Is DBNull.Value Then
                        .NoBinaryChecksum = drDados("No_BinaryChecksum")
                    Else
                        .NoBinaryChecksum = 0
                    End If
                    If Not drDados("Hr_Sincronizou") Is DBNull.Value Then
                        .HrSincronizou = drDados("Hr_Sincronizou")
                    Else
                        .HrSincronizou = Nothing
                    End If
                    If Not drDados("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = drDados("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' Returning inside Try still runs the Finally, so the reader is closed before the
                ' BO reaches the caller.
                Return oLogSincronizacao
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not drDados Is Nothing Then
                drDados.Close()
            End If
        End Try
        ' Reached only when the reader had no row.
        Return Nothing

    End Function

    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is True and skips the rest, all inside one
    ''' RequiresNew transaction. That transaction stays separate even if the caller is already in an
    ''' ambient transaction. If any _salvar throws, Complete is never reached and disposing the
    ''' scope rolls back every item. For example, in a list of three where the second fails, none of
    ''' the three is committed.
    ''' </summary>
    Public Sub Salvar(ByRef LogSincronizacaoBO As List(Of LogSincronizacaoBO))
        Dim oLogSincronizacao As LogSincronizacaoBO
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The permission check runs on a connection that is closed here, before the scope
            ' starts. The connection opened inside the scope is then opened while the new ambient
            ' transaction is active.
            Me.BDados.FecharConexao()
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each oLogSincronizacao In LogSincronizacaoBO
                    If oLogSincronizacao.FoiAtualizado Then
                        oLogSincronizacao.DefinirBDados(Me.BDados)
                        oLogSincronizacao._salvar()
                    End If
                Next
                ' Marks the transaction to commit when the Using block disposes the scope. Without
                ' this call, disposal rolls it back.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Saves the single BO inside its own RequiresNew transaction, using the same close-then-reopen
    ''' order as the list version. Unlike the list version, it saves without checking FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef LogSincronizacaoBO As LogSincronizacaoBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                LogSincronizacaoBO.DefinirBDados(Me.BDados)
                LogSincronizacaoBO._salvar()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Requires the Alterar permission and returns a new, unsaved BO bound to BDados. The Finally
    ''' closes the connection even after Return, so the BO holds a handle whose connection is
    ''' closed.
    ''' </summary>
    Public Function Novo() As LogSincronizacaoBO
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New LogSincronizacaoBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Checks the Incluir permission, binds the BO to BDados and returns whatever Integer the BO's
    ''' _incluir produces. No TransactionScope is created here, so the insert runs in any
    ''' transaction the caller already has.
    ''' </summary>
    Public Function Incluir(ByRef LogSincronizacao As LogSincronizacaoBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            LogSincronizacao.DefinirBDados(Me.BDados)
            Return LogSincronizacao._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Checks the Alterar permission and updates through the BO's _alterar on the open connection,
    ''' with no TransactionScope of its own.
    ''' </summary>
    Public Sub Alterar(ByRef LogSincronizacao As LogSincronizacaoBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            LogSincronizacao.DefinirBDados(Me.BDados)
            LogSincronizacao._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list, whatever its FoiAtualizado flag, inside one RequiresNew
    ''' transaction. Either all of the deletions commit together or none of them do.
    ''' </summary>
    Public Sub Excluir(ByRef LogSincronizacaoBO As List(Of LogSincronizacaoBO), Optional IcSincronizando As Boolean = False)
        Dim oLogSincronizacao As LogSincronizacaoBO
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each oLogSincronizacao In LogSincronizacaoBO
                    oLogSincronizacao.DefinirBDados(Me.BDados)
                    oLogSincronizacao._excluir()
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
    ''' Deletes a single BO, using the same permission check and the same close-then-reopen
    ''' transaction order as the list version.
    ''' </summary>
    Public Sub Excluir(ByRef LogSincronizacaoBO As LogSincronizacaoBO, Optional IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                LogSincronizacaoBO.DefinirBDados(Me.BDados)
                LogSincronizacaoBO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Builds the DAL on first use and rebuilds it whenever Contexto.IdConexao differs from the
    ''' stored id. For example, a first call with id 5 builds and stores 5, a later call with 5
    ''' returns the same instance, and a call with 7 builds a new one. The query and delete methods
    ''' here get their DAL from FabricaDeDados, not from this cache. Or evaluates both operands,
    ''' which is harmless for these two cheap checks.
    ''' </summary>
    Public Function LogSincronizacaoDAL() As LogSincronizacaoDALSQLServer
        If (Me._LogSincronizacaoDAL Is Nothing) Or Me._idConexaoCarregada <> Contexto.IdConexao Then
            Me._LogSincronizacaoDAL = New LogSincronizacaoDALSQLServer
            Me._idConexaoCarregada = Contexto.IdConexao
        End If
        Return Me._LogSincronizacaoDAL
    End Function
    ''' <summary>
    ''' Loads the user through Contexto with BDados, so the connection must already be open. Each of
    ''' the five known operation names (Consultar, Incluir, Alterar, Excluir, Imprimir) maps to
    ''' True. Any other name throws an ErroGenericoException that carries the name, so for example
    ''' "Exportar" ends in an exception rather than a False result.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim lgAcessoPermitido As Boolean = False
        Dim oConfiguracao As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        Select Case dsMetodo
            Case "Consultar"
                lgAcessoPermitido = True
            Case "Incluir"
                lgAcessoPermitido = True
            Case "Alterar"
                lgAcessoPermitido = True
            Case "Excluir"
                lgAcessoPermitido = True
            Case "Imprimir"
                lgAcessoPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return lgAcessoPermitido
    End Function

    ''' <summary>
    ''' Delegates removal of old log rows to the DAL, passing BDados as it stands. Unlike the public
    ''' methods, it neither opens nor closes the connection and runs no permission check, so the
    ''' connection state is left to the caller.
    ''' </summary>
    Friend Sub ExcluirLogSincronizacaoAntigos()
        Dim daFabrica As ILogSincronizacaoDAL
        daFabrica = FabricaDeDados.FabricarLogSincronizacaoDAL
        daFabrica._excluirLogSincronizacaoAntigos(Me.BDados)
    End Sub

End Class
