' Business layer for report filter records: reading goes through a DAL from FabricaDeDados, and
' each row's five columns are mapped into FiltroRelatorioBO objects, with defaults for nulls.
' Writing is handed back to the BO's own _salvar, _incluir, _alterar and _excluir methods, after
' each BO is given this object's BancoDeDados. Public methods open the shared connection, run
' _acessoPermitido, then close the connection in Finally. The Friend _consultar and _obter never
' open or close it, so their caller must already hold it open. Batch saves and deletes close the
' connection after the permission check and reopen it inside a new TransactionScope, completing
' the scope only after every item has been processed without an exception.
Imports BriviLio.Valor.Comum
Imports System.Data.Common
Imports System.Transactions

Public Class FiltroRelatorioBP

    '##########################################
    '############# Atributos ##################
    '##########################################
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    '################################################
    '### Construtores #########
    '################################################
    Public Sub New()
        ' Parameterless construction always throws, so a usable instance always goes through one
        ' of the other constructors.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe FiltroRelatorioBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module creates a BancoDeDados for that same module, with an empty string as the
    ''' second argument. A ModuloSistema value not listed in the Select leaves _BDados as Nothing.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Financeiro
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.DFe
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.DFe, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorNFeSincronizador
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorNFeSincronizador, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.NotaFiscalServio
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.NotaFiscalServio, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.SmsDB
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.SmsDB, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorNFeMonitor
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorNFeMonitor, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.LogPortal
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.LogPortal, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.EstoqueDB
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.EstoqueDB, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorCTeMonitor
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorCTeMonitor, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorCTeSincronizador
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorCTeSincronizador, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorGNREMonitor
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorGNREMonitor, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub


    ''' <summary>
    ''' Reuses a BancoDeDados the caller already holds, so this object works on the caller's
    ''' connection; it pairs naturally with _consultar and _obter, which leave the connection alone.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub


    Public ReadOnly Property BDados() As BancoDeDados
        Get
            BDados = Me._BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            usuarioVO = Me._usuarioVO
        End Get
    End Property

    '################################################
    '### Métodos Públicos de Acesso ao Objeto #######
    '################################################
    Public Function Consultar(Optional ByVal CdFiltroRelatorio As Int32 = 0) As List(Of FiltroRelatorioBO)

        Dim FiltroRelatorioDAL As IFiltroRelatorioDAL = FabricaDeDados.FabricarFiltroRelatorioDAL()
        Dim dr As DbDataReader = Nothing
        Dim listaFiltroRelatorioBO As New List(Of FiltroRelatorioBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through Contexto using BDados.
            Me.BDados.AbrirConexao()

            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = FiltroRelatorioDAL._consultar(Me.BDados, CdFiltroRelatorio, "", "")

            While dr.Read()

                Dim FiltroRelatorioBO As New FiltroRelatorioBO(Me.BDados)
                With FiltroRelatorioBO

                    ' Null columns get fixed defaults: 0 for Cd_FiltroRelatorio and No_CheckSum,
                    ' String.Empty for Ds_ and Nm_FiltroRelatorio, and False for Ic_Sincronizado.
                    ' For example, a row with No_CheckSum NULL yields NoCheckSum = 0. The same
                    ' mapping is repeated in Obter, _consultar and _obter, so a column change must
                    ' be made in all four.
                    If dr("Cd_FiltroRelatorio") IsNot DBNull.Value Then
                        .CdFiltroRelatorio = CInt(dr("Cd_FiltroRelatorio"))
                    Else
                        .CdFiltroRelatorio = 0
                    End If

                    If dr("Ds_FiltroRelatorio") IsNot DBNull.Value Then
                        .DsFiltroRelatorio = CStr(dr("Ds_FiltroRelatorio"))
                    Else
                        .DsFiltroRelatorio = String.Empty
                    End If

                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If dr("Nm_FiltroRelatorio") IsNot DBNull.Value Then
                        .NmFiltroRelatorio = CStr(dr("Nm_FiltroRelatorio"))
                    Else
                        .NmFiltroRelatorio = String.Empty
                    End If

                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ' Every row read becomes a new BO bound to this BDados, kept in reader order.
                listaFiltroRelatorioBO.Add(FiltroRelatorioBO)

            End While

        Catch ex As Exception
            ' Rethrowing with Throw ex restarts the exception's stack trace at this line.
            Throw ex
        Finally
            ' Runs on success and on failure; the reader is closed only if the DAL call returned
            ' one.
            Me.BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        ' With no rows the result is an empty list, not Nothing.
        Return listaFiltroRelatorioBO

    End Function

    Public Function Obter(ByRef CdFiltroRelatorio As Int32) As FiltroRelatorioBO

        ' A zero code is rejected before any connection is opened, with a plain Exception rather
        ' than ErroGenericoException.
        If CdFiltroRelatorio = 0 Then
            Throw New Exception("Erro na consulta da FiltroRelatorio, não foi informado o código para pesquisa")
        End If

        Dim FiltroRelatorioDAL As IFiltroRelatorioDAL = FabricaDeDados.FabricarFiltroRelatorioDAL()
        Dim dr As DbDataReader = Nothing
        Dim FiltroRelatorioBO As FiltroRelatorioBO = Nothing

        Try
            Me.BDados.AbrirConexao()

            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = FiltroRelatorioDAL._obter(Me.BDados, CdFiltroRelatorio)

            ' Only the first row is read. If the reader has no row, the method returns Nothing
            ' instead of throwing.
            If dr.Read Then

                FiltroRelatorioBO = New FiltroRelatorioBO(Me.BDados)
                With FiltroRelatorioBO

                    If dr("Cd_FiltroRelatorio") IsNot DBNull.Value Then
                        .CdFiltroRelatorio = CInt(dr("Cd_FiltroRelatorio"))
                    Else
                        .CdFiltroRelatorio = 0
                    End If

                    If dr("Ds_FiltroRelatorio") IsNot DBNull.Value Then
                        .DsFiltroRelatorio = CStr(dr("Ds_FiltroRelatorio"))
                    Else
                        .DsFiltroRelatorio = String.Empty
                    End If

                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If dr("Nm_FiltroRelatorio") IsNot DBNull.Value Then
                        .NmFiltroRelatorio = CStr(dr("Nm_FiltroRelatorio"))
                    Else
                        .NmFiltroRelatorio = String.Empty
                    End If

                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try

        ' Callers must test for Nothing when no record matched the code.
        Return FiltroRelatorioBO

    End Function

    ''' <summary>
    ''' Same reading and mapping as Consultar, but without AbrirConexao or FecharConexao. The caller
    ''' must have BDados open and keeps ownership of it. Only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdFiltroRelatorio As Int32 = 0) As List(Of FiltroRelatorioBO)

        Dim FiltroRelatorioDAL As IFiltroRelatorioDAL = FabricaDeDados.FabricarFiltroRelatorioDAL()
        Dim dr As DbDataReader = Nothing
        Dim listaFiltroRelatorioBO As New List(Of FiltroRelatorioBO)

        Try

            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = FiltroRelatorioDAL._consultar(Me.BDados, CdFiltroRelatorio, "", "")

            While dr.Read()

                Dim FiltroRelatorioBO As New FiltroRelatorioBO(Me.BDados)
                With FiltroRelatorioBO

                    If dr("Cd_FiltroRelatorio") IsNot DBNull.Value Then
                        .CdFiltroRelatorio = CInt(dr("Cd_FiltroRelatorio"))
                    Else
                        .CdFiltroRelatorio = 0
                    End If

                    If dr("Ds_FiltroRelatorio") IsNot DBNull.Value Then
                        .DsFiltroRelatorio = CStr(dr("Ds_FiltroRelatorio"))
                    Else
                        .DsFiltroRelatorio = String.Empty
                    End If

                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If dr("Nm_FiltroRelatorio") IsNot DBNull.Value Then
                        .NmFiltroRelatorio = CStr(dr("Nm_FiltroRelatorio"))
                    Else
                        .NmFiltroRelatorio = String.Empty
                    End If

                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                listaFiltroRelatorioBO.Add(FiltroRelatorioBO)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return listaFiltroRelatorioBO

    End Function

    ''' <summary>
    ''' Same as Obter but leaves the connection untouched, so it can run inside a caller's open
    ''' connection. A zero code still throws before the DAL is reached.
    ''' </summary>
    Friend Function _obter(ByRef CdFiltroRelatorio As Int32) As FiltroRelatorioBO

        If CdFiltroRelatorio = 0 Then
            Throw New Exception("Erro na consulta da FiltroRelatorio, não foi informado o código para pesquisa")
        End If

        Dim FiltroRelatorioDAL As IFiltroRelatorioDAL = FabricaDeDados.FabricarFiltroRelatorioDAL()
        Dim dr As DbDataReader = Nothing
        Dim FiltroRelatorioBO As FiltroRelatorioBO = Nothing

        Try

            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = FiltroRelatorioDAL._obter(Me.BDados, CdFiltroRelatorio)

            If dr.Read Then

                FiltroRelatorioBO = New FiltroRelatorioBO(Me.BDados)
                With FiltroRelatorioBO

                    If dr("Cd_FiltroRelatorio") IsNot DBNull.Value Then
                        .CdFiltroRelatorio = CInt(dr("Cd_FiltroRelatorio"))
                    Else
                        .CdFiltroRelatorio = 0
                    End If

                    If dr("Ds_FiltroRelatorio") IsNot DBNull.Value Then
                        .DsFiltroRelatorio = CStr(dr("Ds_FiltroRelatorio"))
                    Else
                        .DsFiltroRelatorio = String.Empty
                    End If

                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If dr("Nm_FiltroRelatorio") IsNot DBNull.Value Then
                        .NmFiltroRelatorio = CStr(dr("Nm_FiltroRelatorio"))
                    Else
                        .NmFiltroRelatorio = String.Empty
                    End If

                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return FiltroRelatorioBO

    End Function

    ''' <summary>
    ''' Saves only the items whose FoiAtualizado returns True, all inside one new transaction. With
    ''' an empty list, or when no item changed, the scope completes without calling _salvar.
    ''' </summary>
    Public Sub Salvar(ByRef FiltroRelatorioBO As List(Of FiltroRelatorioBO))

        Try

            Me.BDados.AbrirConexao()

            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection is closed after the permission check so that it is reopened inside
            ' the TransactionScope below.
            Me.BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                For Each FiltroRelatorio As FiltroRelatorioBO In FiltroRelatorioBO

                    If FiltroRelatorio.FoiAtualizado() Then
                        ' Each BO is pointed at this object's connection right before saving,
                        ' whatever BancoDeDados it held before.
                        FiltroRelatorio.DefinirBDados(Me.BDados)
                        FiltroRelatorio._salvar()
                    End If

                Next

                ' Reached only if every _salvar returned normally. An exception leaves the Using
                ' block without Complete, so disposing the scope rolls the transaction back.
                ts.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection on every path, including after a rollback.
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the list overload, this saves the BO without checking FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef FiltroRelatorioBO As FiltroRelatorioBO)

        Try

            Me.BDados.AbrirConexao()

            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()

            ' RequiresNew starts a separate transaction even when the caller already has an
            ' ambient one.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                FiltroRelatorioBO.DefinirBDados(Me.BDados)
                FiltroRelatorioBO._salvar()

                ts.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Requires the Alterar permission and returns an empty BO bound to BDados. The connection is
    ''' closed in Finally before the caller gets the BO, so the BO holds a BancoDeDados whose
    ''' connection is closed.
    ''' </summary>
    Public Function Novo() As FiltroRelatorioBO

        Try

            Me.BDados.AbrirConexao()

            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New FiltroRelatorioBO(Me.BDados)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Returns whatever Int32 _incluir produces. There is no TransactionScope here, unlike Salvar
    ''' and Excluir.
    ''' </summary>
    Public Function Incluir(ByRef FiltroRelatorio As FiltroRelatorioBO) As Int32

        Try

            Me.BDados.AbrirConexao()

            If Me._acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            FiltroRelatorio.DefinirBDados(Me.BDados)

            Return FiltroRelatorio._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Calls _alterar directly, with no FoiAtualizado check and no TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef FiltroRelatorio As FiltroRelatorioBO)

        Try

            Me.BDados.AbrirConexao()

            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            FiltroRelatorio.DefinirBDados(Me.BDados)

            FiltroRelatorio._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every item in the list inside one new transaction. If any _excluir throws, Complete
    ''' is skipped and none of the deletions are committed.
    ''' </summary>
    Public Sub Excluir(ByRef FiltroRelatorioBO As List(Of FiltroRelatorioBO), Optional ByVal IcSincronizando As Boolean = False)

        Try

            Me.BDados.AbrirConexao()

            If Me._acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                For Each FiltroRelatorio As FiltroRelatorioBO In FiltroRelatorioBO

                    FiltroRelatorio.DefinirBDados(Me.BDados)
                    FiltroRelatorio._excluir()

                Next

                ts.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-item delete, following the same close, reopen in scope and complete sequence as the
    ''' list overload.
    ''' </summary>
    Public Sub Excluir(ByRef FiltroRelatorioBO As FiltroRelatorioBO, Optional ByVal IcSincronizando As Boolean = False)

        Try

            Me.BDados.AbrirConexao()

            If Me._acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                FiltroRelatorioBO.DefinirBDados(Me.BDados)
                FiltroRelatorioBO._excluir()

                ts.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub


    '#############################################
    '######### Métodos Privados ##################
    '#############################################

    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim IcPermitido As Boolean = False
        ' Loads the logged user through Contexto with the current connection, which is why every
        ' public caller opens BDados before this check.
        Dim UsuarioLogado As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        ' Each of the five method names listed returns True. Any other name throws
        ' ErroGenericoException instead of returning False, so a misspelt name such as "Consulta"
        ' fails with the support message.
        Select Case dsMetodo
            Case "Consultar"
                IcPermitido = True
            Case "Incluir"
                IcPermitido = True
            Case "Alterar"
                IcPermitido = True
            Case "Excluir"
                IcPermitido = True
            Case "Imprimir"
                IcPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        ' Only True can be returned here, because the unmatched case throws instead.
        Return IcPermitido

    End Function

    Public Event AndamentoFiltroRelatorio(ByVal DsAndamento As String)


End Class
