' Provides the business-layer operations for card-type records (TipoCartaoBO). It reads rows
' through a data-access object from FabricaDeDados and turns each reader row into a TipoCartaoBO,
' replacing NULL columns with defaults. Saving, inserting, updating and deleting are handed to the
' BO's own _salvar, _incluir, _alterar and _excluir after the BO is given this instance's
' BancoDeDados. Each public method opens the connection, calls _acessoPermitido, and closes the
' connection in Finally. The Friend _consultar and _obter do neither, so they run on a connection
' the caller already holds. The list save and the delete methods close the connection after the
' permission check and reopen it inside a RequiresNew TransactionScope.
Option Explicit On
Option Strict On
Public Class TipoCartaoBP
    ''' <summary>
    ''' Shared by every DAL call, every BO created or saved here, and the permission lookup. It
    ''' stays Nothing when the public constructor receives a module value that no Case lists.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

    Public Event AndamentoTipoCartao(ByVal DsAndamento As String)

    ''' <summary>
    ''' Always throws, so an instance can only be built with a module or an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TipoCartaoBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Each listed module value creates a BancoDeDados for that same module. The user object is
    ''' stored whichever branch runs.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Valor
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Valor)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Corporativo
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Corporativo)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.NFCe
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.NFCe)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Frente_de_Caixa
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Frente_de_Caixa)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.SAT
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.SAT)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CTe
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.CTe)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.MDFe
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.MDFe)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.HotelEnterprise
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.HotelEnterprise)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.PEAFEstoque
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.PEAFEstoque)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.PEAFMesa
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.PEAFMesa)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.PEAFPizzaria
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.PEAFPizzaria)
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Reuses the caller's BancoDeDados instead of creating one, so this instance shares the
    ''' caller's connection state. This is what lets _consultar and _obter run inside work the
    ''' caller has already opened.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO

    End Sub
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

    ''' <summary>
    ''' Returns every matching row as a new TipoCartaoBO, or an empty list when the reader has no
    ''' rows. The default filters 0 and "" go unchanged to the DAL's _consultar, which decides how
    ''' they restrict the query.
    ''' </summary>
    Public Function Consultar(Optional CdTipoCartao As Int32 = 0, Optional NmTipoCartao As String = "") As List(Of TipoCartaoBO)
        Dim TipoCartaoDAL As ITipoCartaoDAL = FabricaDeDados.FabricarTipoCartaoDAL()
        Dim TipoCartaoDR As Data.Common.DbDataReader = Nothing
        Dim ArrTipoCartao As New List(Of TipoCartaoBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido looks
            ' up the user through Contexto with this BancoDeDados.
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Consultar") = False Then
                Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            TipoCartaoDR = TipoCartaoDAL._consultar(Me.BDados, CdTipoCartao, NmTipoCartao)
            ' Each row becomes a separate TipoCartaoBO bound to the same BancoDeDados, so it can
            ' later be saved through this instance.
            Do While TipoCartaoDR.Read
                Dim TipoCartaoBO As New TipoCartaoBO(Me.BDados)
                With TipoCartaoBO
                    ' Every column follows the same pattern: a NULL becomes 0, False or
                    ' String.Empty rather than raising a cast error. For example, a row with
                    ' Nm_TipoCartao NULL yields NmTipoCartao = "".
                    If TipoCartaoDR("Cd_TipoCartao") Is DBNull.Value = False Then
                        .CdTipoCartao = CInt(TipoCartaoDR("Cd_TipoCartao"))
                    Else
                        .CdTipoCartao = 0
                    End If
                    If TipoCartaoDR("Ic_Sincronizado") Is DBNull.Value = False Then
                        .IcSincronizado = CBool(TipoCartaoDR("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If TipoCartaoDR("Nm_TipoCartao") Is DBNull.Value = False Then
                        .NmTipoCartao = CStr(TipoCartaoDR("Nm_TipoCartao"))
                    Else
                        .NmTipoCartao = String.Empty
                    End If
                    If TipoCartaoDR("No_PessoaImpressaNoCupom") Is DBNull.Value = False Then
                        ' CByte accepts only 0 to 255; a stored value such as 300 raises an
                        ' OverflowException, which leaves the loop and still runs Finally.
                        .NoPessoaImpressaNoCupom = CByte(TipoCartaoDR("No_PessoaImpressaNoCupom"))
                    Else
                        .NoPessoaImpressaNoCupom = 0
                    End If
                    If TipoCartaoDR("Qt_PendenciasPermitidas") Is DBNull.Value = False Then
                        .QtPendenciasPermitidas = CInt(TipoCartaoDR("Qt_PendenciasPermitidas"))
                    Else
                        .QtPendenciasPermitidas = 0
                    End If
                    If TipoCartaoDR("No_CheckSum") Is DBNull.Value = False Then
                        .NoCheckSum = CInt(TipoCartaoDR("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ArrTipoCartao.Add(TipoCartaoBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally

            ' Runs on success and on failure. The reader is closed only when the DAL returned one;
            ' it stays Nothing if the permission check threw first.
            Me.BDados.FecharConexao()
            If TipoCartaoDR Is Nothing = False Then
                TipoCartaoDR.Close()
            End If
        End Try
        Return ArrTipoCartao
    End Function
    ''' <summary>
    ''' Zero is rejected before any connection is opened. Otherwise the result is a single BO, or
    ''' Nothing when no row matches.
    ''' </summary>
    Public Function Obter(ByRef CdTipoCartao As Int32) As TipoCartaoBO
        If CdTipoCartao = 0 Then
            Throw New Exception("Erro na consulta da TipoCartao, não foi informado o código para pesquisa")
        End If
        Dim TipoCartaoDAL As ITipoCartaoDAL = FabricaDeDados.FabricarTipoCartaoDAL()
        Dim TipoCartaoDR As Data.Common.DbDataReader = Nothing
        Dim TipoCartaoBO As TipoCartaoBO = Nothing
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Consultar") = False Then
                Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            TipoCartaoDR = TipoCartaoDAL._obter(Me.BDados, CdTipoCartao)
            ' Only the first row is read; any further rows the DAL returns are ignored.
            If TipoCartaoDR.Read = True Then
                Dim TipoCartao As New TipoCartaoBO(Me.BDados)
                With TipoCartao
                    If TipoCartaoDR("Cd_TipoCartao") Is DBNull.Value = False Then
                        .CdTipoCartao = CInt(TipoCartaoDR("Cd_TipoCartao"))
                    Else
                        .CdTipoCartao = 0
                    End If
                    If TipoCartaoDR("Ic_Sincronizado") Is DBNull.Value = False Then
                        .IcSincronizado = CBool(TipoCartaoDR("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If TipoCartaoDR("Nm_TipoCartao") Is DBNull.Value = False Then
                        .NmTipoCartao = CStr(TipoCartaoDR("Nm_TipoCartao"))
                    Else
                        .NmTipoCartao = String.Empty
                    End If
                    If TipoCartaoDR("No_PessoaImpressaNoCupom") Is DBNull.Value = False Then
                        .NoPessoaImpressaNoCupom = CByte(TipoCartaoDR("No_PessoaImpressaNoCupom"))
                    Else
                        .NoPessoaImpressaNoCupom = 0
                    End If
                    If TipoCartaoDR("Qt_PendenciasPermitidas") Is DBNull.Value = False Then
                        .QtPendenciasPermitidas = CInt(TipoCartaoDR("Qt_PendenciasPermitidas"))
                    Else
                        .QtPendenciasPermitidas = 0
                    End If
                    If TipoCartaoDR("No_CheckSum") Is DBNull.Value = False Then
                        .NoCheckSum = CInt(TipoCartaoDR("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                TipoCartaoBO = TipoCartao
            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If TipoCartaoDR Is Nothing = False Then
                TipoCartaoDR.Close()
            End If
        End Try
        Return TipoCartaoBO
    End Function
    ''' <summary>
    ''' Same mapping as Consultar, but it never opens or closes the connection. The caller must
    ''' already have BancoDeDados open, for example through the Friend constructor. The reader is
    ''' still closed here.
    ''' </summary>
    Friend Function _consultar(Optional CdTipoCartao As Int32 = 0, Optional NmTipoCartao As String = "") As List(Of TipoCartaoBO)
        Dim TipoCartaoDAL As ITipoCartaoDAL = FabricaDeDados.FabricarTipoCartaoDAL()
        Dim TipoCartaoDR As Data.Common.DbDataReader = Nothing
        Dim ArrTipoCartao As New List(Of TipoCartaoBO)
        Try
            If Me._acessoPermitido("Consultar") = False Then
                Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            TipoCartaoDR = TipoCartaoDAL._consultar(Me.BDados, CdTipoCartao, NmTipoCartao)
            Do While TipoCartaoDR.Read
                Dim TipoCartaoBO As New TipoCartaoBO(Me.BDados)
                With TipoCartaoBO
                    If TipoCartaoDR("Cd_TipoCartao") Is DBNull.Value = False Then
                        .CdTipoCartao = CInt(TipoCartaoDR("Cd_TipoCartao"))
                    Else
                        .CdTipoCartao = 0
                    End If
                    If TipoCartaoDR("Ic_Sincronizado") Is DBNull.Value = False Then
                        .IcSincronizado = CBool(TipoCartaoDR("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If TipoCartaoDR("Nm_TipoCartao") Is DBNull.Value = False Then
                        .NmTipoCartao = CStr(TipoCartaoDR("Nm_TipoCartao"))
                    Else
                        .NmTipoCartao = String.Empty
                    End If
                    If TipoCartaoDR("No_PessoaImpressaNoCupom") Is DBNull.Value = False Then
                        .NoPessoaImpressaNoCupom = CByte(TipoCartaoDR("No_PessoaImpressaNoCupom"))
                    Else
                        .NoPessoaImpressaNoCupom = 0
                    End If
                    If TipoCartaoDR("Qt_PendenciasPermitidas") Is DBNull.Value = False Then
                        .QtPendenciasPermitidas = CInt(TipoCartaoDR("Qt_PendenciasPermitidas"))
                    Else
                        .QtPendenciasPermitidas = 0
                    End If
                    If TipoCartaoDR("No_CheckSum") Is DBNull.Value = False Then
                        .NoCheckSum = CInt(TipoCartaoDR("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ArrTipoCartao.Add(TipoCartaoBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally

            If TipoCartaoDR Is Nothing = False Then
                TipoCartaoDR.Close()
            End If
        End Try
        Return ArrTipoCartao
    End Function
    ''' <summary>
    ''' Same as Obter without opening or closing the connection: zero throws at once, and no
    ''' matching row returns Nothing.
    ''' </summary>
    Friend Function _obter(ByRef CdTipoCartao As Int32) As TipoCartaoBO
        If CdTipoCartao = 0 Then
            Throw New Exception("Erro na consulta da TipoCartao, não foi informado o código para pesquisa")
        End If
        Dim TipoCartaoDAL As ITipoCartaoDAL = FabricaDeDados.FabricarTipoCartaoDAL()
        Dim TipoCartaoDR As Data.Common.DbDataReader = Nothing
        Dim TipoCartaoBO As TipoCartaoBO = Nothing
        Try
            If Me._acessoPermitido("Consultar") = False Then
                Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            TipoCartaoDR = TipoCartaoDAL._obter(Me.BDados, CdTipoCartao)
            If TipoCartaoDR.Read = True Then
                Dim TipoCartao As New TipoCartaoBO(Me.BDados)
                With TipoCartao
                    If TipoCartaoDR("Cd_TipoCartao") Is DBNull.Value = False Then
                        .CdTipoCartao = CInt(TipoCartaoDR("Cd_TipoCartao"))
                    Else
                        .CdTipoCartao = 0
                    End If
                    If TipoCartaoDR("Ic_Sincronizado") Is DBNull.Value = False Then
                        .IcSincronizado = CBool(TipoCartaoDR("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If TipoCartaoDR("Nm_TipoCartao") Is DBNull.Value = False Then
                        .NmTipoCartao = CStr(TipoCartaoDR("Nm_TipoCartao"))
                    Else
                        .NmTipoCartao = String.Empty
                    End If
                    If TipoCartaoDR("No_PessoaImpressaNoCupom") Is DBNull.Value = False Then
                        .NoPessoaImpressaNoCupom = CByte(TipoCartaoDR("No_PessoaImpressaNoCupom"))
                    Else
                        .NoPessoaImpressaNoCupom = 0
                    End If
                    If TipoCartaoDR("Qt_PendenciasPermitidas") Is DBNull.Value = False Then
                        .QtPendenciasPermitidas = CInt(TipoCartaoDR("Qt_PendenciasPermitidas"))
                    Else
                        .QtPendenciasPermitidas = 0
                    End If
                    If TipoCartaoDR("No_CheckSum") Is DBNull.Value = False Then
                        .NoCheckSum = CInt(TipoCartaoDR("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                TipoCartaoBO = TipoCartao
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If TipoCartaoDR Is Nothing = False Then
                TipoCartaoDR.Close()
            End If
        End Try
        Return TipoCartaoBO
    End Function
    ''' <summary>
    ''' Saves only items whose FoiAtualizado is True; unchanged items are skipped. All saves share
    ''' one transaction, and an empty list completes the scope with nothing written.
    ''' </summary>
    Public Sub Salvar(ByRef TipoCartaoBO As List(Of TipoCartaoBO))
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Alterar") = False Then
                Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closed after the check and reopened inside the scope, so the saves use a connection
            ' opened after the transaction began.
            Me.BDados.FecharConexao()
            Using TransactionScope = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each TipoCartao As TipoCartaoBO In TipoCartaoBO
                    If (TipoCartao.FoiAtualizado) Then
                        ' Each item is pointed at this instance's BancoDeDados before saving,
                        ' replacing whatever it held, so all items write through the connection
                        ' opened in this scope.
                        TipoCartao.DefinirBDados(Me.BDados)
                        TipoCartao._salvar()
                    End If

                Next
                ' Reached only after every selected item's _salvar returns. An exception skips
                ' this, and disposing an uncompleted scope rolls back every save in the batch.
                TransactionScope.Complete()
            End Using
        Catch ex As Exception

            Throw ex
        Finally
            ' Runs after the Using block has disposed the scope, whether it committed or rolled
            ' back.
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the list overload, this saves the item without checking FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef TipoCartaoBO As TipoCartaoBO)
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Alterar") = False Then
                Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            Using TransactionScope = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                TipoCartaoBO.DefinirBDados(Me.BDados)
                TipoCartaoBO._salvar()
                TransactionScope.Complete()
            End Using
        Catch ex As Exception

            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Guarded by the "Alterar" key, not "Incluir". The BO is returned bound to BancoDeDados even
    ''' though Finally closes the connection right after the Return value is built.
    ''' </summary>
    Public Function Novo() As TipoCartaoBO
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Alterar") = False Then
                Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New TipoCartaoBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Returns the Int32 produced by the BO's _incluir. No TransactionScope is created here, so the
    ''' insert runs on the plainly opened connection.
    ''' </summary>
    Public Function Incluir(ByRef TipoCartao As TipoCartaoBO) As Int32
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Incluir") = False Then
                Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            TipoCartao.DefinirBDados(Me.BDados)
            Return TipoCartao._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Updates through _alterar on the plainly opened connection, with no transaction scope and no
    ''' FoiAtualizado check.
    ''' </summary>
    Public Sub Alterar(ByRef TipoCartao As TipoCartaoBO)
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Alterar") = False Then
                Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            TipoCartao.DefinirBDados(Me.BDados)
            TipoCartao._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every item in the list inside one RequiresNew scope, so a failure on any item rolls
    ''' back the deletions already made in that call.
    ''' </summary>
    Public Sub Excluir(ByRef TipoCartaoBO As List(Of TipoCartaoBO), Optional IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Excluir") = False Then
                Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using TransactionScope = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' All items are deleted, with no FoiAtualizado filter as in the list save.
                For Each TipoCartao As TipoCartaoBO In TipoCartaoBO
                    TipoCartao.DefinirBDados(Me.BDados)
                    TipoCartao._excluir()
                Next
                TransactionScope.Complete()
            End Using
        Catch ex As Exception

            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-item form of the list delete: same check, then a close and a reopen inside its own
    ''' RequiresNew scope.
    ''' </summary>
    Public Sub Excluir(ByRef TipoCartaoBO As TipoCartaoBO, Optional IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Excluir") = False Then
                Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using TransactionScope = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                TipoCartaoBO.DefinirBDados(Me.BDados)
                TipoCartaoBO._excluir()
                ' Skipped if _excluir throws, so the scope is disposed without completing and the
                ' deletion is not kept.
                TransactionScope.Complete()
            End Using
        Catch ex As Exception

            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Loads the user through Contexto on each call, so a failure there reaches the caller as an
    ''' exception. The decision then depends only on the key text: each listed key returns True. Any
    ''' other key throws here instead of returning False; "Imprimir", for instance, falls into Case
    ''' Else, because the listed key is spelled "Impremir" and matching is exact.
    ''' </summary>
    Private Function _acessoPermitido(dsMetodo As String) As Boolean
        Dim icAcessoPermitido As Boolean = False
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                icAcessoPermitido = True
            Case "Incluir"
                icAcessoPermitido = True
            Case "Alterar"
                icAcessoPermitido = True
            Case "Excluir"
                icAcessoPermitido = True
            Case "Impremir"
                icAcessoPermitido = True
            Case Else
                ' The message is built by appending the suggestion text to the key, so the key
                ' appears first inside the single format argument.
                Throw New BriviLio.Valor.ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return icAcessoPermitido


    End Function

End Class
