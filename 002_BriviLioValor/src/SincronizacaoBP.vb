' Serves as the business layer for synchronization records, which hold a key, event, timestamp,
' table name, database user and two checksums. It wraps one BancoDeDados connection holder, picked
' by module or handed in by a friend caller, and checks permission through _acessoPermitido before
' each operation. Reads turn rows from an ISincronizacaoDAL data reader into SincronizacaoBO
' objects. Writes give each BO the shared BancoDeDados and call the BO's own _salvar, _incluir,
' _alterar or _excluir. Public query and write methods open the connection and close it in
' Finally, while the Friend _consultar and _obter leave the connection state to their caller.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Controlador
Imports System.Transactions

Public Class SincronizacaoBP
    ''' <summary>
    ''' Shared by every method and by every SincronizacaoBO this class creates or saves, so all of
    ''' them work over the same connection holder.
    ''' </summary>
    Private _BDados As Comum.BancoDeDados
    ''' <summary>
    ''' Passed to Contexto._obterUsuario on each permission check; it is kept as given and never
    ''' checked here.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
    Public Event AndamentoSincronizacao(ByVal DsAndamento As String)
    Public Sub New()
        ' Always throws, so an instance can only come from a constructor that fixes the module or
        ' supplies a BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe SincronizacaoBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Each listed module builds its own BancoDeDados with an empty second argument. Any module
    ''' value not listed leaves _BDados as Nothing, and the first AbrirConexao call would then fail
    ''' on a null reference.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case ModuloSistema.CTe
                _BDados = New BancoDeDados(ModuloSistema.CTe, "")
            Case ModuloSistema.AdministradoraCobranca
                _BDados = New BancoDeDados(ModuloSistema.AdministradoraCobranca, "")
            Case ModuloSistema.NFe
                _BDados = New BancoDeDados(ModuloSistema.NFe, "")
            Case ModuloSistema.Valor
                _BDados = New BancoDeDados(ModuloSistema.Valor, "")
            Case ModuloSistema.Farmacia
                _BDados = New BancoDeDados(ModuloSistema.Farmacia, "")
            Case ModuloSistema.Teleatendimento
                _BDados = New BancoDeDados(ModuloSistema.Teleatendimento, "")
            Case ModuloSistema.SPED
                _BDados = New BancoDeDados(ModuloSistema.SPED, "")
            Case ModuloSistema.MDFe
                _BDados = New BancoDeDados(ModuloSistema.MDFe, "")
            Case ModuloSistema.GuiaRecolhimento
                _BDados = New BancoDeDados(ModuloSistema.GuiaRecolhimento, "")
            Case ModuloSistema.Cadastros
                _BDados = New BancoDeDados(ModuloSistema.Cadastros, "")
            Case ModuloSistema.NFCe
                _BDados = New BancoDeDados(ModuloSistema.NFCe, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados the caller already holds, so this class works on the caller's
    ''' connection and possibly the caller's open transaction.
    ''' </summary>
    Friend Sub New(ByRef BDados As Comum.BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
    Public ReadOnly Property BDados As Comum.BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#Region "Consultar"
    ''' <summary>
    ''' Sends every filter to the DAL unchanged. An omitted Date becomes Date.MinValue and an
    ''' omitted IdSincronizacao becomes 0, and the DAL decides whether those values mean "no
    ''' filter". With no matching rows the result is an empty list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal DsChave As String = "", Optional ByVal DsEvento As String = "", Optional ByVal HrSincronizacaoInicial As Date = Nothing, Optional ByVal HrSincronizacaoFinal As Date = Nothing, Optional ByVal IdSincronizacao As Int32 = Nothing, Optional ByVal NmTabela As String = "") As List(Of SincronizacaoBO)
        Dim _SincronizacaoDAL As ISincronizacaoDAL = FabricaDeDados.FabricarSincronizacaoDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim arrSincronizacao As New List(Of SincronizacaoBO)
        Try
            ' The connection is opened before the permission check, and _acessoPermitido looks up
            ' the user through BDados.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = _SincronizacaoDAL._consultar(BDados, DsChave, DsEvento, HrSincronizacaoInicial, HrSincronizacaoFinal, IdSincronizacao, NmTabela)
            While dr.Read
                ' Each row gets its own BO bound to this BancoDeDados, so a later Salvar or
                ' Excluir can use it without rebinding.
                Dim SincronizacaoLida As New SincronizacaoBO(BDados)
                With SincronizacaoLida
                    ' Every column is checked for DBNull. Text columns fall back to String.Empty
                    ' and the others fall back to Nothing, which is the type's default, for
                    ' example 0 for a numeric id.
                    If dr.Item("Ds_Chave") IsNot DBNull.Value Then
                        .DsChave = dr.Item("Ds_Chave")
                    Else
                        .DsChave = String.Empty
                    End If
                    If dr.Item("Ds_Evento") IsNot DBNull.Value Then
                        .DsEvento = dr.Item("Ds_Evento")
                    Else
                        .DsEvento = String.Empty
                    End If
                    If dr.Item("Hr_Sincronizacao") IsNot DBNull.Value Then
                        .HrSincronizacao = dr.Item("Hr_Sincronizacao")
                    Else
                        .HrSincronizacao = Nothing
                    End If
                    If dr.Item("Id_Sincronizacao") IsNot DBNull.Value Then
                        .IdSincronizacao = dr.Item("Id_Sincronizacao")
                    Else
                        .IdSincronizacao = Nothing
                    End If
                    If dr.Item("Nm_Tabela") IsNot DBNull.Value Then
                        .NmTabela = dr.Item("Nm_Tabela")
                    Else
                        .NmTabela = String.Empty
                    End If
                    If dr.Item("Nm_UsuarioDB") IsNot DBNull.Value Then
                        .NmUsuarioDB = dr.Item("Nm_UsuarioDB")
                    Else
                        .NmUsuarioDB = String.Empty
                    End If
                    If dr.Item("No_BinaryChecksum") IsNot DBNull.Value Then
                        .NoBinaryChecksum = dr.Item("No_BinaryChecksum")
                    Else
                        .NoBinaryChecksum = Nothing
                    End If
                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                arrSincronizacao.Add(SincronizacaoLida)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection is closed after each call even
            ' when the permission check or the read throws.
            BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return arrSincronizacao
    End Function
    ''' <summary>
    ''' Gets one record by id, or Nothing when no row matches.
    ''' </summary>
    Public Function Obter(ByRef IdSincronizacao As Int32) As SincronizacaoBO
        ' An id of 0 is refused before any connection is opened. An id of 0 is also what an
        ' omitted Integer turns into, so it cannot mean "no record".
        If IdSincronizacao = 0 Then
            Throw New Exception("Erro na consulta da Sincronizacao, não foi informado o código para pesquisa")
        End If
        Dim _SincronizacaoDAL As ISincronizacaoDAL = FabricaDeDados.FabricarSincronizacaoDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim Sincronizacao As SincronizacaoBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = _SincronizacaoDAL._obter(BDados, IdSincronizacao)
            ' Reads only the first row. Any further rows the DAL returns are ignored.
            If dr.Read Then
                Dim SincronizacaoLida As New SincronizacaoBO(BDados)
                With SincronizacaoLida
                    If dr.Item("Ds_Chave") IsNot DBNull.Value Then
                        .DsChave = dr.Item("Ds_Chave")
                    Else
                        .DsChave = String.Empty
                    End If
                    If dr.Item("Ds_Evento") IsNot DBNull.Value Then
                        .DsEvento = dr.Item("Ds_Evento")
                    Else
                        .DsEvento = String.Empty
                    End If
                    If dr.Item("Hr_Sincronizacao") IsNot DBNull.Value Then
                        .HrSincronizacao = dr.Item("Hr_Sincronizacao")
                    Else
                        .HrSincronizacao = Nothing
                    End If
                    If dr.Item("Id_Sincronizacao") IsNot DBNull.Value Then
                        .IdSincronizacao = dr.Item("Id_Sincronizacao")
                    Else
                        .IdSincronizacao = Nothing
                    End If
                    If dr.Item("Nm_Tabela") IsNot DBNull.Value Then
                        .NmTabela = dr.Item("Nm_Tabela")
                    Else
                        .NmTabela = String.Empty
                    End If
                    If dr.Item("Nm_UsuarioDB") IsNot DBNull.Value Then
                        .NmUsuarioDB = dr.Item("Nm_UsuarioDB")
                    Else
                        .NmUsuarioDB = String.Empty
                    End If
                    If dr.Item("No_BinaryChecksum") IsNot DBNull.Value Then
                        .NoBinaryChecksum = dr.Item("No_BinaryChecksum")
                    Else
                        .NoBinaryChecksum = Nothing
                    End If
                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                Sincronizacao = SincronizacaoLida
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not dr Is Nothing Then dr.Close()
        End Try
        Return Sincronizacao
    End Function
    ''' <summary>
    ''' Does the same filtering and mapping as Consultar but never opens or closes BDados. The
    ''' caller must already have the connection open, for example inside its own TransactionScope,
    ''' and only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal DsChave As String = "", Optional ByVal DsEvento As String = "", Optional ByVal HrSincronizacaoInicial As Date = Nothing, Optional ByVal HrSincronizacaoFinal As Date = Nothing, Optional ByVal IdSincronizacao As Int32 = Nothing, Optional ByVal NmTabela As String = "") As List(Of SincronizacaoBO)
        Dim _SincronizacaoDAL As ISincronizacaoDAL = FabricaDeDados.FabricarSincronizacaoDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim arrSincronizacao As New List(Of SincronizacaoBO)
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = _SincronizacaoDAL._consultar(BDados, DsChave, DsEvento, HrSincronizacaoInicial, HrSincronizacaoFinal, IdSincronizacao, NmTabela)
            While dr.Read
                Dim SincronizacaoLida As New SincronizacaoBO(BDados)
                With SincronizacaoLida
                    If dr.Item("Ds_Chave") IsNot DBNull.Value Then
                        .DsChave = dr.Item("Ds_Chave")
                    Else
                        .DsChave = String.Empty
                    End If
                    If dr.Item("Ds_Evento") IsNot DBNull.Value Then
                        .DsEvento = dr.Item("Ds_Evento")
                    Else
                        .DsEvento = String.Empty
                    End If
                    If dr.Item("Hr_Sincronizacao") IsNot DBNull.Value Then
                        .HrSincronizacao = dr.Item("Hr_Sincronizacao")
                    Else
                        .HrSincronizacao = Nothing
                    End If
                    If dr.Item("Id_Sincronizacao") IsNot DBNull.Value Then
                        .IdSincronizacao = dr.Item("Id_Sincronizacao")
                    Else
                        .IdSincronizacao = Nothing
                    End If
                    If dr.Item("Nm_Tabela") IsNot DBNull.Value Then
                        .NmTabela = dr.Item("Nm_Tabela")
                    Else
                        .NmTabela = String.Empty
                    End If
                    If dr.Item("Nm_UsuarioDB") IsNot DBNull.Value Then
                        .NmUsuarioDB = dr.Item("Nm_UsuarioDB")
                    Else
                        .NmUsuarioDB = String.Empty
                    End If
                    If dr.Item("No_BinaryChecksum") IsNot DBNull.Value Then
                        .NoBinaryChecksum = dr.Item("No_BinaryChecksum")
                    Else
                        .NoBinaryChecksum = Nothing
                    End If
                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                arrSincronizacao.Add(SincronizacaoLida)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return arrSincronizacao
    End Function
    ''' <summary>
    ''' Friend twin of Obter. It keeps the id-zero check but leaves opening and closing the
    ''' connection to the caller, so it can run inside a caller's open connection or transaction.
    ''' </summary>
    Friend Function _obter(ByRef IdSincronizacao As Int32) As SincronizacaoBO
        If IdSincronizacao = 0 Then
            Throw New Exception("Erro na consulta da Sincronizacao, não foi informado o código para pesquisa")
        End If
        Dim _SincronizacaoDAL As ISincronizacaoDAL = FabricaDeDados.FabricarSincronizacaoDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim Sincronizacao As SincronizacaoBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = _SincronizacaoDAL._obter(BDados, IdSincronizacao)
            If dr.Read Then
                Dim SincronizacaoLida As New SincronizacaoBO(BDados)
                With SincronizacaoLida
                    If dr.Item("Ds_Chave") IsNot DBNull.Value Then
                        .DsChave = dr.Item("Ds_Chave")
                    Else
                        .DsChave = String.Empty
                    End If
                    If dr.Item("Ds_Evento") IsNot DBNull.Value Then
                        .DsEvento = dr.Item("Ds_Evento")
                    Else
                        .DsEvento = String.Empty
                    End If
                    If dr.Item("Hr_Sincronizacao") IsNot DBNull.Value Then
                        .HrSincronizacao = dr.Item("Hr_Sincronizacao")
                    Else
                        .HrSincronizacao = Nothing
                    End If
                    If dr.Item("Id_Sincronizacao") IsNot DBNull.Value Then
                        .IdSincronizacao = dr.Item("Id_Sincronizacao")
                    Else
                        .IdSincronizacao = Nothing
                    End If
                    If dr.Item("Nm_Tabela") IsNot DBNull.Value Then
                        .NmTabela = dr.Item("Nm_Tabela")
                    Else
                        .NmTabela = String.Empty
                    End If
                    If dr.Item("Nm_UsuarioDB") IsNot DBNull.Value Then
                        .NmUsuarioDB = dr.Item("Nm_UsuarioDB")
                    Else
                        .NmUsuarioDB = String.Empty
                    End If
                    If dr.Item("No_BinaryChecksum") IsNot DBNull.Value Then
                        .NoBinaryChecksum = dr.Item("No_BinaryChecksum")
                    Else
                        .NoBinaryChecksum = Nothing
                    End If
                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                Sincronizacao = SincronizacaoLida
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then dr.Close()
        End Try
        Return Sincronizacao
    End Function
#End Region
#Region "DML"
    ''' <summary>
    ''' Saves a batch as a single unit. Only items whose FoiAtualizado is True are written, and
    ''' untouched items are skipped without any database call.
    ''' </summary>
    Public Sub Salvar(ByRef SincronizacaoBO As List(Of SincronizacaoBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection used for the permission check is closed before the TransactionScope
            ' exists, then reopened inside it. The work then runs on a connection opened while the
            ' new transaction is ambient, instead of one opened before the scope existed.
            BDados.FecharConexao()
            ' RequiresNew starts a transaction separate from any ambient one, so this batch
            ' commits or rolls back by itself, whatever the caller's transaction does.
            Using escopoTransacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each Sincronizacao As SincronizacaoBO In SincronizacaoBO
                    If Sincronizacao.FoiAtualizado Then
                        Sincronizacao.DefinirBDados(BDados)
                        Sincronizacao._salvar()
                    End If
                Next
                ' Reached only if every _salvar returned without throwing. If any item throws, the
                ' scope is disposed without Complete and all writes made in it roll back,
                ' including those of earlier items.
                escopoTransacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the list overload, it does not check FoiAtualizado, so _salvar is called for this BO
    ''' whether or not it was changed.
    ''' </summary>
    Public Sub Salvar(ByRef SincronizacaoBO As SincronizacaoBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using escopoTransacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                SincronizacaoBO.DefinirBDados(BDados)
                SincronizacaoBO._salvar()
                escopoTransacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Checks the "Alterar" permission, not "Incluir". The new BO is bound to BDados, but the
    ''' Finally block has closed the connection by the time the caller receives it.
    ''' </summary>
    Public Function Novo() As SincronizacaoBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New SincronizacaoBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Returns whatever Int32 the BO's _incluir produces. No TransactionScope is created here, so
    ''' the insert runs in any ambient transaction the caller has, or in none.
    ''' </summary>
    Public Function Incluir(ByRef Sincronizacao As SincronizacaoBO) As Int32
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            Sincronizacao.DefinirBDados(BDados)
            Return Sincronizacao._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Like Incluir, it runs without its own TransactionScope, binding the BO to this BancoDeDados
    ''' and delegating to _alterar.
    ''' </summary>
    Public Sub Alterar(ByRef Sincronizacao As SincronizacaoBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Sincronizacao.DefinirBDados(BDados)
            Sincronizacao._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every item in the list inside one RequiresNew transaction, with no FoiAtualizado
    ''' filter. If any _excluir throws, the scope ends without Complete and the deletes already made
    ''' are rolled back.
    ''' </summary>
    Public Sub Excluir(ByRef SincronizacaoBO As List(Of SincronizacaoBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Closed and reopened for the same reason as in Salvar, so the deletes run on a
            ' connection opened inside the new scope.
            BDados.FecharConexao()
            Using escopoTransacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each Sincronizacao As SincronizacaoBO In SincronizacaoBO
                    Sincronizacao.DefinirBDados(BDados)
                    Sincronizacao._excluir()
                Next
                escopoTransacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes a single record in its own RequiresNew transaction, using the same close-then-reopen
    ''' order as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef SincronizacaoBO As SincronizacaoBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using escopoTransacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                SincronizacaoBO.DefinirBDados(BDados)
                SincronizacaoBO._excluir()

                escopoTransacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Turns the operation name into a permission result. "Consultar", "Incluir", "Alterar",
    ''' "Excluir" and "Imprimir" each return True, and any other name throws ErroGenericoException
    ''' instead of returning False. Callers must pass one of these exact, case-sensitive strings.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim acessoPermitido As Boolean = False
        Dim _usuarioBO As UsuarioBO
        ' Runs on every check, before the name is looked at, so any exception from the user lookup
        ' reaches the calling method ahead of the name test.
        _usuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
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
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return acessoPermitido
    End Function
    ''' <summary>
    ''' Hands the event and key straight to the DAL deletion. It does no permission check and does
    ''' not open or close the connection, so the caller must supply an open BDados connection and
    ''' any transaction it needs.
    ''' </summary>
    Friend Sub _excluirSincronizacao(ByVal DsEvento As String, ByVal DsChave As String)
        Dim _Recebimento As ISincronizacaoDAL = FabricaDeDados.FabricarSincronizacaoDAL()
        _Recebimento._excluirSincronizacao(BDados, DsEvento, DsChave)
    End Sub
End Class
