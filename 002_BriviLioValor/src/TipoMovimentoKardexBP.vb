' Business-layer access to kardex movement type records: it checks permission, reads rows through
' a DAL from FabricaDeDados into TipoMovimentoKardexBO objects, and hands inserts, updates and
' deletes to those objects. All work goes through one BancoDeDados kept for the instance's
' lifetime, either built from the system module in the public constructor or passed in by the
' Friend one. Public methods open the connection, call _acessoPermitido, do their work and close
' the connection in Finally. The Friend _consultar and _obter never open or close it, so they run
' on a connection the caller has already opened. Saves and deletes run inside a new
' TransactionScope and commit only if every object's operation returns without throwing.
Imports BriviLio.Valor.Comum
Imports System.Transactions

Public Class TipoMovimentoKardexBP

    ''' <summary>
    ''' Connection wrapper shared with every TipoMovimentoKardexBO this class creates or receives.
    ''' It is set only by a constructor and is reached through the BDados property.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As UsuarioVO
    Public Event AndamentoTipoMovimentoKardex(ByVal DsAndamento As String)

    ''' <summary>
    ''' Always throws, so an instance can only be built by stating which system module it serves.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TipoMovimentoKardexBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module gets its own BancoDeDados for that module. A module value not listed here
    ''' matches no Case and leaves _BDados unset. The module is passed ByRef but never changed.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.ImportadorXml : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ImportadorXml, "")
            Case Enumerador.ModuloSistema.AddOn : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.AddOn, "")
            Case Enumerador.ModuloSistema.ValorIntegrator : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorIntegrator, "")
            Case Enumerador.ModuloSistema.ValorWebService : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorWebService, "")
            Case Enumerador.ModuloSistema.ValorMT : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorMT, "")
            Case Enumerador.ModuloSistema.Retaguarda_PAF_ECF : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Retaguarda_PAF_ECF, "")
            Case Enumerador.ModuloSistema.Retaguarda_PAF_MFD : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Retaguarda_PAF_MFD, "")
            Case Enumerador.ModuloSistema.Retaguarda_PAF_NFCE : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Retaguarda_PAF_NFCE, "")
            Case Enumerador.ModuloSistema.ValorSAT : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorSAT, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a connection wrapper owned by another class in the same assembly. This lets
    ''' _consultar and _obter run on that caller's connection, which must already be open.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' The optional code defaults to Nothing, which for Integer is 0, and is passed to the DAL
    ''' unchanged. Every row the reader returns becomes one BO, so the result is an empty list, not
    ''' Nothing, when no rows come back.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdTipoMovimentoKardex As Integer = Nothing) As List(Of TipoMovimentoKardexBO)

        Dim _TipoMovimentoKardexDAL As ITipoMovimentoKardexDAL = FabricaDeDados.FabricarTipoMovimentoKardexDAL
        Dim drTipoMovimentoKardex As Data.Common.DbDataReader = Nothing
        Dim _TipoMovimentoKardexBOList As New List(Of TipoMovimentoKardexBO)

        Try
            BDados.AbrirConexao()
            ' The connection is opened first because the permission check resolves the user
            ' through BDados.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            drTipoMovimentoKardex = _TipoMovimentoKardexDAL._consultar(BDados, CdTipoMovimentoKardex)

            ' Se encontrar dados do TipoMovimentoKardex
            While drTipoMovimentoKardex.Read
                ' Adiciona um elemento na lista de TipoMovimentoKardex
                Dim objeto As New TipoMovimentoKardexBO(BDados)
                With objeto
                    ' Each column maps a database NULL to a fixed default: code to 0, description
                    ' to an empty string, synchronized flag to False, checksum to 0. For example,
                    ' a row with code 7 and a NULL description yields a BO with
                    ' CdTipoMovimentoKardex 7 and DsTipoMovimentoKardex "".
                    If drTipoMovimentoKardex("Cd_TipoMovimentoKardex") IsNot DBNull.Value Then .CdTipoMovimentoKardex = CType(drTipoMovimentoKardex("Cd_TipoMovimentoKardex"), Integer) Else .CdTipoMovimentoKardex = Nothing
                    If drTipoMovimentoKardex("Ds_TipoMovimentoKardex") IsNot DBNull.Value Then .DsTipoMovimentoKardex = CType(drTipoMovimentoKardex("Ds_TipoMovimentoKardex"), String) Else .DsTipoMovimentoKardex = String.Empty
                    If drTipoMovimentoKardex("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(drTipoMovimentoKardex("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
                    If drTipoMovimentoKardex("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(drTipoMovimentoKardex("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With
                _TipoMovimentoKardexBOList.Add(objeto)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection opened above is closed even when
            ' the permission check or a row conversion throws.
            BDados.FecharConexao()
            ' Fechando o acesso ao Banco de Dados, devido o DataReader
            If Not drTipoMovimentoKardex Is Nothing Then
                drTipoMovimentoKardex.Close()
            End If

        End Try
        Return _TipoMovimentoKardexBOList
    End Function


    ''' <summary>
    ''' Returns the BO for the first row found, or Nothing when no row matches. The ByRef code is
    ''' only read.
    ''' </summary>
    Public Function Obter(ByRef CdTipoMovimentoKardex As Integer) As TipoMovimentoKardexBO
        ' Comparing an Integer with Nothing is the same as comparing with 0, so code 0 is rejected
        ' before any connection is opened.
        If CdTipoMovimentoKardex = Nothing Then
            Throw New Exception("Erro na consulta da TipoMovimentoKardex, não foi informado o código para pesquisa")
        End If

        Dim _TipoMovimentoKardexDAL As ITipoMovimentoKardexDAL = FabricaDeDados.FabricarTipoMovimentoKardexDAL
        Dim drTipoMovimentoKardex As Data.Common.DbDataReader
        Dim _TipoMovimentoKardexBO As TipoMovimentoKardexBO = Nothing

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            drTipoMovimentoKardex = _TipoMovimentoKardexDAL._obter(BDados, CdTipoMovimentoKardex)
            ' Only the first row is read, so any further rows the DAL returns are ignored.
            If drTipoMovimentoKardex.Read Then
                Dim objeto As New TipoMovimentoKardexBO(BDados)
                With objeto
                    If drTipoMovimentoKardex("Cd_TipoMovimentoKardex") IsNot DBNull.Value Then .CdTipoMovimentoKardex = CType(drTipoMovimentoKardex("Cd_TipoMovimentoKardex"), Integer) Else .CdTipoMovimentoKardex = Nothing
                    If drTipoMovimentoKardex("Ds_TipoMovimentoKardex") IsNot DBNull.Value Then .DsTipoMovimentoKardex = CType(drTipoMovimentoKardex("Ds_TipoMovimentoKardex"), String) Else .DsTipoMovimentoKardex = String.Empty
                    If drTipoMovimentoKardex("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(drTipoMovimentoKardex("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
                    If drTipoMovimentoKardex("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(drTipoMovimentoKardex("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With
                _TipoMovimentoKardexBO = objeto
            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            ' Fechando o acesso ao Banco de Dados, devido o DataReader
            If Not drTipoMovimentoKardex Is Nothing Then
                drTipoMovimentoKardex.Close()
            End If

        End Try

        Return _TipoMovimentoKardexBO
    End Function

    ''' <summary>
    ''' Same mapping as Consultar but without opening or closing the connection. The caller must
    ''' hold BDados open, both for the user lookup in _acessoPermitido and for the reader.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdTipoMovimentoKardex As Integer = Nothing) As List(Of TipoMovimentoKardexBO)
        Dim _TipoMovimentoKardexDAL As ITipoMovimentoKardexDAL = FabricaDeDados.FabricarTipoMovimentoKardexDAL
        Dim drTipoMovimentoKardex As Data.Common.DbDataReader = Nothing
        Dim _TipoMovimentoKardexBOList As New List(Of TipoMovimentoKardexBO)

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The reader is the only resource this method owns, so Finally closes only the reader
            ' and leaves the shared connection open for the caller.
            drTipoMovimentoKardex = _TipoMovimentoKardexDAL._consultar(BDados, CdTipoMovimentoKardex)
            ' Se encontrar dados do TipoMovimentoKardex
            While drTipoMovimentoKardex.Read
                ' Adiciona um elemento na lista de TipoMovimentoKardex
                Dim objeto As New TipoMovimentoKardexBO(BDados)
                With objeto
                    If drTipoMovimentoKardex("Cd_TipoMovimentoKardex") IsNot DBNull.Value Then .CdTipoMovimentoKardex = CType(drTipoMovimentoKardex("Cd_TipoMovimentoKardex"), Integer) Else .CdTipoMovimentoKardex = Nothing
                    If drTipoMovimentoKardex("Ds_TipoMovimentoKardex") IsNot DBNull.Value Then .DsTipoMovimentoKardex = CType(drTipoMovimentoKardex("Ds_TipoMovimentoKardex"), String) Else .DsTipoMovimentoKardex = String.Empty
                    If drTipoMovimentoKardex("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(drTipoMovimentoKardex("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
                    If drTipoMovimentoKardex("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(drTipoMovimentoKardex("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With
                _TipoMovimentoKardexBOList.Add(objeto)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Fechando o acesso ao Banco de Dados, devido o DataReader
            If Not drTipoMovimentoKardex Is Nothing Then
                drTipoMovimentoKardex.Close()
            End If
        End Try
        Return _TipoMovimentoKardexBOList
    End Function


    ''' <summary>
    ''' Connection-neutral twin of Obter. Code 0 still throws, and no matching row returns Nothing.
    ''' </summary>
    Friend Function _obter(ByRef CdTipoMovimentoKardex As Integer) As TipoMovimentoKardexBO
        If CdTipoMovimentoKardex = Nothing Then
            Throw New Exception("Erro na consulta da TipoMovimentoKardex, não foi informado o código para pesquisa")
        End If

        Dim _TipoMovimentoKardexDAL As ITipoMovimentoKardexDAL = FabricaDeDados.FabricarTipoMovimentoKardexDAL
        Dim drTipoMovimentoKardex As Data.Common.DbDataReader
        Dim _TipoMovimentoKardexBO As TipoMovimentoKardexBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The DAL reads through the caller's open BDados, so this call can sit inside a
            ' caller's larger unit of work.
            drTipoMovimentoKardex = _TipoMovimentoKardexDAL._obter(BDados, CdTipoMovimentoKardex)
            If drTipoMovimentoKardex.Read Then
                Dim objeto As New TipoMovimentoKardexBO(BDados)
                With objeto
                    If drTipoMovimentoKardex("Cd_TipoMovimentoKardex") IsNot DBNull.Value Then .CdTipoMovimentoKardex = CType(drTipoMovimentoKardex("Cd_TipoMovimentoKardex"), Integer) Else .CdTipoMovimentoKardex = Nothing
                    If drTipoMovimentoKardex("Ds_TipoMovimentoKardex") IsNot DBNull.Value Then .DsTipoMovimentoKardex = CType(drTipoMovimentoKardex("Ds_TipoMovimentoKardex"), String) Else .DsTipoMovimentoKardex = String.Empty
                    If drTipoMovimentoKardex("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(drTipoMovimentoKardex("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
                    If drTipoMovimentoKardex("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(drTipoMovimentoKardex("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With
                _TipoMovimentoKardexBO = objeto
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Fechando o acesso ao Banco de Dados, devido o DataReader
            If Not drTipoMovimentoKardex Is Nothing Then
                drTipoMovimentoKardex.Close()
            End If

        End Try

        Return _TipoMovimentoKardexBO
    End Function

    ''' <summary>
    ''' Saves a list as one unit. Objects whose FoiAtualizado is False are skipped, and an empty
    ''' list commits nothing.
    ''' </summary>
    Public Sub Salvar(ByRef TipoMovimentoKardexBO As List(Of TipoMovimentoKardexBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection used for the permission check is closed before the scope starts, so
            ' the reopen below happens inside the transaction scope.
            BDados.FecharConexao()
            ' RequiresNew starts a transaction of its own even if the caller already has an
            ' ambient one, so this batch commits or rolls back independently of the caller.
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Para cada updade existente na Lista, executa o Save do Objeto
                BDados.AbrirConexao()
                For Each objeto As TipoMovimentoKardexBO In TipoMovimentoKardexBO
                    ' Se o item da Lista foi Alterado
                    If objeto.FoiAtualizado Then
                        ' Seta o Acesso a Dados para o objeto
                        objeto.DefinirBDados(BDados)
                        ' Inclui ou Altera o objeto da Lista
                        objeto._salvar()
                    End If
                Next
                ' Reached only if every _salvar returned. If one throws, the scope is disposed
                ' without Complete and the earlier saves in the list are rolled back too.
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object version of the batch save. It saves without checking FoiAtualizado and uses
    ''' the same close, scope, reopen order.
    ''' </summary>
    Public Sub Salvar(ByRef TipoMovimentoKardexBO As TipoMovimentoKardexBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                TipoMovimentoKardexBO.DefinirBDados(BDados)
                TipoMovimentoKardexBO._salvar()
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Uses the "Alterar" permission. The returned BO is bound to this instance's BDados, but the
    ''' connection is closed in Finally before the caller uses it.
    ''' </summary>
    Public Function Novo() As TipoMovimentoKardexBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The return value is computed before Finally runs, so the connection is closed after
            ' the object is built.
            Return New TipoMovimentoKardexBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever the object's _incluir returns. Unlike Salvar, no TransactionScope is
    ''' created here, so the insert runs on the plain connection.
    ''' </summary>
    Public Function Incluir(ByRef TipoMovimentoKardex As TipoMovimentoKardexBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            TipoMovimentoKardex.DefinirBDados(BDados)
            Return TipoMovimentoKardex._incluir
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    ''' Updates one object on the open connection without a TransactionScope. The object is rebound
    ''' to this instance's BDados first, so one built elsewhere still writes through this
    ''' connection.
    ''' </summary>
    Public Sub Alterar(ByRef TipoMovimentoKardex As TipoMovimentoKardexBO)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            TipoMovimentoKardex.DefinirBDados(BDados)
            TipoMovimentoKardex._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every object in the list, with no FoiAtualizado filter. IcSincronizando is accepted
    ''' but not read in this method.
    ''' </summary>
    Public Sub Excluir(ByRef TipoMovimentoKardexBO As List(Of TipoMovimentoKardexBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Each object is rebound to the connection opened inside the scope before its
                ' delete, so all deletes share the transaction.
                For Each objeto As TipoMovimentoKardexBO In TipoMovimentoKardexBO
                    objeto.DefinirBDados(BDados)
                    objeto._excluir()
                Next
                ' Any _excluir that throws skips Complete, and disposing the scope rolls back the
                ' deletes already made for this list.
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object delete using the same permission check, close, scope, reopen order as the list
    ''' version.
    ''' </summary>
    Public Sub Excluir(ByRef TipoMovimentoKardexBO As TipoMovimentoKardexBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                TipoMovimentoKardexBO.DefinirBDados(BDados)
                TipoMovimentoKardexBO._excluir()
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#Region " Segurança de Acesso "

    ''' <summary>
    ''' Exactly five method names grant access: Consultar, Incluir, Alterar, Excluir and Imprimir.
    ''' For those five it returns True, so the "no permission" throws in the callers run only for a
    ''' name outside this list.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim _permitido As Boolean = False
        ' The user is resolved through BDados, so callers must have opened the connection before
        ' calling this.
        Dim _UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, BDados)
        ' The match is an exact, case-sensitive string comparison: "consultar" in lower case falls
        ' to Case Else.
        Select Case dsMetodo
            Case = "Consultar" : _permitido = True
            Case = "Incluir" : _permitido = True
            Case = "Alterar" : _permitido = True
            Case = "Excluir" : _permitido = True
            Case = "Imprimir" : _permitido = True
            ' An unknown name throws instead of returning False. For example, "Imprimir2" gives a
            ' message that ends with "Imprimir2 procure o suporte técnico".
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return _permitido
    End Function

#End Region

End Class
