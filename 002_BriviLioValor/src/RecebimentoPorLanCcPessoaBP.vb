' Provides a business-process layer over receipt-to-person-account-entry records, sitting between
' callers and both the data-access layer and the record objects. Reads get a DAL object from
' FabricaDeDados, run a query through the shared BancoDeDados and copy each reader row into a
' RecebimentoPorLanCcPessoaBO, turning DBNull into Nothing. Writes hand the same BancoDeDados to
' each BO and call its own _salvar, _incluir, _alterar or _excluir. Every public method opens the
' connection, checks permission, works, then closes the connection in Finally. The Friend
' _consultar and _obter skip opening and closing, so a caller that already holds BDados open can
' reuse it.
Imports System.Data.Common
Imports System.Transactions

''' <summary>
''' One instance owns or borrows one BancoDeDados and one user; every method below works through
''' that pair.
''' </summary>
Public Class RecebimentoPorLanCcPessoaBP
    Private _BDados As BancoDeDados
    Private _usuarioVO As Comum.UsuarioVO
    ''' <summary>
    ''' Throws unconditionally, so an instance can only be built with a module and a user, or with
    ''' an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe RecebimentoPorLanCcPessoaBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Each listed module gets a BancoDeDados built for that same module with an empty second
    ''' argument. A module value not listed here leaves _BDados unassigned.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Gerenciador
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Gerenciador, "")
            Case Comum.Enumerador.ModuloSistema.Compras
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Compras, "")
            Case Comum.Enumerador.ModuloSistema.Estoque
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Estoque, "")
            Case Comum.Enumerador.ModuloSistema.Fiscal
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fiscal, "")
            Case Comum.Enumerador.ModuloSistema.Vendas
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Vendas, "")
            Case Comum.Enumerador.ModuloSistema.Financeiro
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case Comum.Enumerador.ModuloSistema.Configuração
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Configuração, "")
            Case Comum.Enumerador.ModuloSistema.ECF
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ECF, "")
            Case Comum.Enumerador.ModuloSistema.NFe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFe, "")
            Case Comum.Enumerador.ModuloSistema.CTe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTe, "")
            Case Comum.Enumerador.ModuloSistema.MDFe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MDFe, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already has rather than creating one. The AbrirConexao and
    ''' FecharConexao calls below then act on the caller's object.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#Region " Eventos "

    Public Event AndamentoRecebimentoPorLanCcPessoa(ByVal DsAndamento As String)

#End Region
    ''' <summary>
    ''' Each filter left out arrives as its type's default, 0 for the Integers and Date's minimum
    ''' value for DtLancamento, and is passed to the DAL unchanged. The result is a new list that is
    ''' empty when no row matches.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoa As Integer = Nothing _
                                                   , Optional ByVal CdPessoaUsuaria As Integer = Nothing _
                                                   , Optional ByVal DtLancamento As Date = Nothing _
                                                   , Optional ByVal NoLancamentoCcPessoa As Integer = Nothing _
                                                   , Optional ByVal NoRecebimento As Integer = Nothing _
                                                    ) As List(Of RecebimentoPorLanCcPessoaBO)
        ' A fresh DAL object is requested from the factory on every call; nothing about it is kept
        ' on the instance.
        Dim _RecebimentoPorLanCcPessoaDAL As IRecebimentoPorLanCcPessoaDAL = FabricaDeDados.FabricarRecebimentoPorLanCcPessoaDAL
        Dim dr As DbDataReader = Nothing
        Dim oLista As New List(Of RecebimentoPorLanCcPessoaBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through BDados.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = _RecebimentoPorLanCcPessoaDAL._consultar(BDados, CdPessoa _
                                                                                        , CdPessoaUsuaria _
                                                                                        , DtLancamento _
                                                                                        , NoLancamentoCcPessoa _
                                                                                        , NoRecebimento _
                                                                                        )
            ' Each row becomes its own BO bound to BDados, so later saves from that BO go through
            ' the same database object.
            Do While dr.Read
                Dim oRecebimentoPorLanCcPessoaBO As New RecebimentoPorLanCcPessoaBO(BDados)
                With oRecebimentoPorLanCcPessoaBO
                    ' A DBNull column is stored as Nothing, which the property's type turns into
                    ' its default; any other value is assigned as read, relying on the column type
                    ' fitting the property.
                    If Not dr("Cd_Pessoa") Is DBNull.Value Then
                        .CdPessoa = dr("Cd_Pessoa")
                    Else
                        .CdPessoa = Nothing
                    End If
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not dr("Dt_Lancamento") Is DBNull.Value Then
                        .DtLancamento = dr("Dt_Lancamento")
                    Else
                        .DtLancamento = Nothing
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not dr("No_LancamentoCcPessoa") Is DBNull.Value Then
                        .NoLancamentoCcPessoa = dr("No_LancamentoCcPessoa")
                    Else
                        .NoLancamentoCcPessoa = Nothing
                    End If
                    If Not dr("No_Recebimento") Is DBNull.Value Then
                        .NoRecebimento = dr("No_Recebimento")
                    Else
                        .NoRecebimento = Nothing
                    End If
                    ' The checksum column is copied like the key columns, so an object saved back
                    ' later carries the value that was read.
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                oLista.Add(oRecebimentoPorLanCcPessoaBO)

            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection is closed and the reader released
            ' even when the permission check or the query throws.
            BDados.FecharConexao()
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
        Return oLista
    End Function

    ''' <summary>
    ''' At least one of the five keys must differ from its default. For example, CdPessoa = 5 with
    ''' the rest left at 0 and Date's minimum passes the guard, while all five at their defaults
    ''' throws before any database work.
    ''' </summary>
    Public Function Obter(ByRef CdPessoa As Integer _
                                                     , ByRef CdPessoaUsuaria As Integer _
                                                     , ByRef DtLancamento As Date _
                                                     , ByRef NoLancamentoCcPessoa As Integer _
                                                     , ByRef NoRecebimento As Integer _
                                                   ) As recebimentoPorLanCcPessoaBO

        ' And evaluates all five comparisons; the condition is true only when every key equals its
        ' type's default value.
        If (CdPessoa = Nothing And CdPessoaUsuaria = Nothing And DtLancamento = Nothing And NoLancamentoCcPessoa = Nothing And NoRecebimento = Nothing) Then
            Throw New Exception("Erro na consulta da RecebimentoPorLanCcPessoa, não foi informado o código para pesquisa")
        End If
        Dim _RecebimentoPorLanCcPessoaDAL As IRecebimentoPorLanCcPessoaDAL = FabricaDeDados.FabricarRecebimentoPorLanCcPessoaDAL
        ' Unlike Consultar, the reader is declared without an initial value; the Finally block
        ' below still tests it for Nothing before closing.
        Dim dr As DbDataReader
        Dim oRecebimentoPorLanCcPessoaBO As RecebimentoPorLanCcPessoaBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = _RecebimentoPorLanCcPessoaDAL._obter(BDados, CdPessoa, CdPessoaUsuaria, DtLancamento, NoLancamentoCcPessoa, NoRecebimento)
            ' Only the first row is read, even if the query returns more. When there are no rows,
            ' the method returns Nothing rather than throwing.
            If dr.Read Then
                oRecebimentoPorLanCcPessoaBO = New RecebimentoPorLanCcPessoaBO(BDados)
                With oRecebimentoPorLanCcPessoaBO
                    If Not dr("Cd_Pessoa") Is DBNull.Value Then
                        .CdPessoa = dr("Cd_Pessoa")
                    Else
                        .CdPessoa = Nothing
                    End If
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not dr("Dt_Lancamento") Is DBNull.Value Then
                        .DtLancamento = dr("Dt_Lancamento")
                    Else
                        .DtLancamento = Nothing
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not dr("No_LancamentoCcPessoa") Is DBNull.Value Then
                        .NoLancamentoCcPessoa = dr("No_LancamentoCcPessoa")
                    Else
                        .NoLancamentoCcPessoa = Nothing
                    End If
                    If Not dr("No_Recebimento") Is DBNull.Value Then
                        .NoRecebimento = dr("No_Recebimento")
                    Else
                        .NoRecebimento = Nothing
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection this method opened, whether the lookup found a row, found none
            ' or failed.
            BDados.FecharConexao()
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
        Return oRecebimentoPorLanCcPessoaBO
    End Function


    ''' <summary>
    ''' Same query and row mapping as Consultar, but it neither opens nor closes the connection.
    ''' BDados must already be open, because both the permission check and the DAL call use it, and
    ''' the caller stays responsible for closing it.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoa As Integer = Nothing _
                                                   , Optional ByVal CdPessoaUsuaria As Integer = Nothing _
                                                   , Optional ByVal DtLancamento As Date = Nothing _
                                                   , Optional ByVal NoLancamentoCcPessoa As Integer = Nothing _
                                                   , Optional ByVal NoRecebimento As Integer = Nothing _
                                                    ) As List(Of RecebimentoPorLanCcPessoaBO)
        Dim _RecebimentoPorLanCcPessoaDAL As IRecebimentoPorLanCcPessoaDAL = FabricaDeDados.FabricarRecebimentoPorLanCcPessoaDAL
        Dim dr As DbDataReader = Nothing
        Dim oLista As New List(Of RecebimentoPorLanCcPessoaBO)
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = _RecebimentoPorLanCcPessoaDAL._consultar(BDados, CdPessoa _
                                                                                        , CdPessoaUsuaria _
                                                                                        , DtLancamento _
                                                                                        , NoLancamentoCcPessoa _
                                                                                        , NoRecebimento _
                                                                                        )
            Do While dr.Read
                Dim oRecebimentoPorLanCcPessoaBO As New RecebimentoPorLanCcPessoaBO(BDados)
                With oRecebimentoPorLanCcPessoaBO
                    If Not dr("Cd_Pessoa") Is DBNull.Value Then
                        .CdPessoa = dr("Cd_Pessoa")
                    Else
                        .CdPessoa = Nothing
                    End If
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not dr("Dt_Lancamento") Is DBNull.Value Then
                        .DtLancamento = dr("Dt_Lancamento")
                    Else
                        .DtLancamento = Nothing
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not dr("No_LancamentoCcPessoa") Is DBNull.Value Then
                        .NoLancamentoCcPessoa = dr("No_LancamentoCcPessoa")
                    Else
                        .NoLancamentoCcPessoa = Nothing
                    End If
                    If Not dr("No_Recebimento") Is DBNull.Value Then
                        .NoRecebimento = dr("No_Recebimento")
                    Else
                        .NoRecebimento = Nothing
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                oLista.Add(oRecebimentoPorLanCcPessoaBO)

            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is released here; the connection is left in whatever state the
            ' caller put it.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
        Return oLista
    End Function

    ''' <summary>
    ''' Same guard and single-row mapping as Obter, without opening or closing the connection, so
    ''' BDados must already be open when this is called.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoa As Integer _
                                                     , ByRef CdPessoaUsuaria As Integer _
                                                     , ByRef DtLancamento As Date _
                                                     , ByRef NoLancamentoCcPessoa As Integer _
                                                     , ByRef NoRecebimento As Integer _
                                                   ) As recebimentoPorLanCcPessoaBO

        ' Same all-defaults guard as in Obter: at least one key must be non-default or the call
        ' throws before touching the database.
        If (CdPessoa = Nothing And CdPessoaUsuaria = Nothing And DtLancamento = Nothing And NoLancamentoCcPessoa = Nothing And NoRecebimento = Nothing) Then
            Throw New Exception("Erro na consulta da RecebimentoPorLanCcPessoa, não foi informado o código para pesquisa")
        End If
        Dim _RecebimentoPorLanCcPessoaDAL As IRecebimentoPorLanCcPessoaDAL = FabricaDeDados.FabricarRecebimentoPorLanCcPessoaDAL
        Dim dr As DbDataReader
        Dim oRecebimentoPorLanCcPessoaBO As RecebimentoPorLanCcPessoaBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = _RecebimentoPorLanCcPessoaDAL._obter(BDados, CdPessoa, CdPessoaUsuaria, DtLancamento, NoLancamentoCcPessoa, NoRecebimento)
            If dr.Read Then
                oRecebimentoPorLanCcPessoaBO = New RecebimentoPorLanCcPessoaBO(BDados)
                With oRecebimentoPorLanCcPessoaBO
                    If Not dr("Cd_Pessoa") Is DBNull.Value Then
                        .CdPessoa = dr("Cd_Pessoa")
                    Else
                        .CdPessoa = Nothing
                    End If
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not dr("Dt_Lancamento") Is DBNull.Value Then
                        .DtLancamento = dr("Dt_Lancamento")
                    Else
                        .DtLancamento = Nothing
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not dr("No_LancamentoCcPessoa") Is DBNull.Value Then
                        .NoLancamentoCcPessoa = dr("No_LancamentoCcPessoa")
                    Else
                        .NoLancamentoCcPessoa = Nothing
                    End If
                    If Not dr("No_Recebimento") Is DBNull.Value Then
                        .NoRecebimento = dr("No_Recebimento")
                    Else
                        .NoRecebimento = Nothing
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
        Return oRecebimentoPorLanCcPessoaBO
    End Function


    ''' <summary>
    ''' Saves a batch in one transaction. The permission check runs on its own short-lived
    ''' connection, which is closed again before the TransactionScope starts.
    ''' </summary>
    Public Sub Salvar(ByRef RecebimentoPorLanCcPessoaBO As List(Of RecebimentoPorLanCcPessoaBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection is closed here so that the one opened inside the scope is opened
            ' under the new transaction instead of outside it.
            BDados.FecharConexao()

            ' RequiresNew starts a transaction independent of any ambient one, so this batch
            ' commits or rolls back by itself even when the caller is inside another scope.
            Using scope As New TransactionScope(TransactionScopeOption.[RequiresNew])
                BDados.AbrirConexao()
                For Each oRecebimentoPorLanCcPessoa As RecebimentoPorLanCcPessoaBO In RecebimentoPorLanCcPessoaBO
                    ' Only objects whose FoiAtualizado is True are written; the others in the list
                    ' are skipped without any database call.
                    If oRecebimentoPorLanCcPessoa.FoiAtualizado Then
                        ' Each BO is pointed at the shared BancoDeDados before saving, so every
                        ' write in the batch goes through the connection opened inside the scope.
                        oRecebimentoPorLanCcPessoa.DefinirBDados(BDados)
                        oRecebimentoPorLanCcPessoa._salvar()
                    End If
                Next
                ' Complete is reached only if every _salvar returned normally. If any item throws,
                ' disposing the scope without Complete discards the whole batch.
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope has been disposed, closing the connection whether the batch
            ' committed or not.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object variant of the batch save. Unlike the list version, it calls _salvar without
    ''' looking at FoiAtualizado, so the object is written even when unchanged.
    ''' </summary>
    Public Sub Salvar(ByRef RecebimentoPorLanCcPessoaBO As RecebimentoPorLanCcPessoaBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            ' Same close-then-reopen pattern as the batch save, so the write runs under a new,
            ' independent transaction.
            Using scope As New TransactionScope(TransactionScopeOption.[RequiresNew])
                BDados.AbrirConexao()
                RecebimentoPorLanCcPessoaBO.DefinirBDados(BDados)
                RecebimentoPorLanCcPessoaBO._salvar()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Requires the Alterar permission rather than Incluir. It returns an unsaved BO bound to
    ''' BDados and writes nothing; the connection is closed again before the caller gets the object.
    ''' </summary>
    Public Function Novo() As RecebimentoPorLanCcPessoaBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Dim oRecebimentoPorLanCcPessoa As New RecebimentoPorLanCcPessoaBO(BDados)
            Return oRecebimentoPorLanCcPessoa
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Checks the Incluir permission and returns whatever integer the BO's _incluir produces. No
    ''' TransactionScope is created here, so the insert joins whatever ambient transaction the
    ''' caller already has, if any.
    ''' </summary>
    Public Function Incluir(ByRef RecebimentoPorLanCcPessoa As RecebimentoPorLanCcPessoaBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' Rebinds the object to this instance's BancoDeDados, which replaces whichever one it
            ' was created with.
            RecebimentoPorLanCcPessoa.DefinirBDados(BDados)
            Return RecebimentoPorLanCcPessoa._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates through the BO's _alterar on the connection opened here. There is no
    ''' TransactionScope, so atomicity depends on the caller.
    ''' </summary>
    Public Sub Alterar(ByRef RecebimentoPorLanCcPessoa As RecebimentoPorLanCcPessoaBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            RecebimentoPorLanCcPessoa.DefinirBDados(BDados)
            RecebimentoPorLanCcPessoa._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Deletes every object in the list inside one new transaction. There is no FoiAtualizado
    ''' filter, so each item is deleted; if any _excluir throws, none of the deletions are
    ''' committed.
    ''' </summary>
    Public Sub Excluir(ByRef RecebimentoPorLanCcPessoaBO As List(Of RecebimentoPorLanCcPessoaBO), _
                Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            ' As in Salvar, the permission connection is closed first and a fresh one is opened
            ' inside the scope, so the deletes run under the new transaction.
            Using scope As New TransactionScope(TransactionScopeOption.[RequiresNew])
                BDados.AbrirConexao()
                For Each oRecebimentoPorLanCcPessoa As RecebimentoPorLanCcPessoaBO In RecebimentoPorLanCcPessoaBO
                    oRecebimentoPorLanCcPessoa.DefinirBDados(BDados)
                    oRecebimentoPorLanCcPessoa._excluir()
                Next
                ' Reached only when every delete returned normally; otherwise disposing the scope
                ' discards all deletions in the batch.
                scope.Complete()
            End Using


        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-object delete, wrapped in its own RequiresNew transaction just like the list version.
    ''' </summary>
    Public Sub Excluir(ByRef RecebimentoPorLanCcPessoaBO As RecebimentoPorLanCcPessoaBO _
              , Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            ' The connection is opened inside the scope so the delete is part of the transaction
            ' that Complete commits.
            Using scope As New TransactionScope(TransactionScopeOption.[RequiresNew])
                BDados.AbrirConexao()
                RecebimentoPorLanCcPessoaBO.DefinirBDados(BDados)
                RecebimentoPorLanCcPessoaBO._excluir()
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#Region " AcessoPermitido "

    ''' <summary>
    ''' Returns True for each of the five listed method names. Any other string throws
    ''' ErroGenericoException instead of returning False, so a caller passing a name not in the list
    ''' fails immediately.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim bPermitido As Boolean = False
        ' Loads the user through BDados, which is why every public caller opens the connection
        ' before calling this, and why the Friend methods need it already open.
        Dim oUsuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, BDados)
        ' Names are matched against these exact string literals, so a caller's dsMetodo must be
        ' spelled the same way to be recognised.
        Select Case dsMetodo
            Case "Consultar"
                bPermitido = True
            Case "Incluir"
                bPermitido = True
            Case "Alterar"
                bPermitido = True
            Case "Excluir"
                bPermitido = True
            Case "Impremir"
                bPermitido = True
            Case Else
                ' The message combines the requested method name with a suggestion to contact
                ' technical support.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

            End Select
        Return bPermitido
    End Function

#End Region

End Class
