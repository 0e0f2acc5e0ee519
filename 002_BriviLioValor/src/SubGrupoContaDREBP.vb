' Business-layer access to DRE subgroup records. Each method builds a data-access object through
' FabricaDeDados, runs it against the instance's BancoDeDados, and maps reader rows onto
' SubGrupoContaDREBO objects, replacing nulls with defaults. Every data method first calls
' _acessoPermitido with an operation name. The public methods open and close the connection
' themselves; the Friend _consultar and _obter do not, so they run against whatever connection
' state the caller has set up. Salvar and Excluir check permission on one connection, close it,
' then reopen inside a new TransactionScope, so all their writes commit together only when
' Complete is reached.
Imports System.Transactions
Imports BriviLio.Valor.Comum
Public Class SubGrupoContaDREBP

    ''' <summary>
    ''' Shared by every method and handed to each SubGrupoContaDREBO through its constructor or
    ''' DefinirBDados, so the objects work on this instance's connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As UsuarioVO

#Region "Eventos"

    Public Event AndamentoSubGrupoContaDRE(ByVal DsAndamento As String)

#End Region

#Region "Construtores"

    ''' <summary>
    ''' Blocks construction without a module, so every usable instance goes through one of the two
    ''' constructors below.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe SubGrupoContaDREBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module gets its own BancoDeDados built with an empty second argument. A module
    ''' value not listed leaves _BDados as Nothing, and the first BDados.AbrirConexao call will then
    ''' throw a NullReferenceException.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)

        Select Case NoModuloSistema

            Case Enumerador.ModuloSistema.SAC
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SAC, "")
            Case Enumerador.ModuloSistema.SEGURANCA
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SEGURANCA, "")
            Case Enumerador.ModuloSistema.VALORCTE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.VALORCTE, "")
            Case Enumerador.ModuloSistema.VALORNFE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.VALORNFE, "")
            Case Enumerador.ModuloSistema.FINANCEIRO
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.FINANCEIRO, "")
            Case Enumerador.ModuloSistema.PORTALCLIENTE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PORTALCLIENTE, "")
            Case Enumerador.ModuloSistema.PORTALGTE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PORTALGTE, "")
            Case Enumerador.ModuloSistema.ESTOQUE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ESTOQUE, "")
            Case Enumerador.ModuloSistema.SINCRONIZA
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SINCRONIZA, "")
            Case Enumerador.ModuloSistema.PONTODEVENDA
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PONTODEVENDA, "")
            Case Enumerador.ModuloSistema.VALORMDFE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.VALORMDFE, "")

        End Select
        _usuarioVO = UsuarioVO

    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados supplied by code in the same assembly instead of creating one, so this
    ''' object shares that object's connection state.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "Propriedades"

    Public ReadOnly Property BDados() As BancoDeDados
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

#Region "Métodos"

    ''' <summary>
    ''' An omitted Integer filter arrives as 0 and an omitted name as an empty string. These values
    ''' go to the data-access layer unchanged, and it decides how they filter.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdGrupoContaDRE As Integer = Nothing _
                            , Optional ByVal CdPessoaUsuaria As Integer = Nothing _
                            , Optional ByVal CdSubGrupoContaDRE As Integer = Nothing _
                            , Optional ByVal NmSubGrupoContaDRE As String = "" _
                            ) As List(Of SubGrupoContaDREBO)

        Dim subGrupoContaDREDAL As ISubGrupoContaDREDAL = FabricaDeDados.FabricarSubGrupoContaDREDAL
        Dim lDBDataReader As Data.Common.DbDataReader = Nothing
        Dim lSubGrupoContaDREBO As New List(Of SubGrupoContaDREBO)

        Try

            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through BDados.
            BDados.AbrirConexao()

            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            lDBDataReader = subGrupoContaDREDAL._consultar(BDados, CdGrupoContaDRE, CdPessoaUsuaria, CdSubGrupoContaDRE, NmSubGrupoContaDRE)

            ' Each row becomes a new SubGrupoContaDREBO bound to BDados. When no rows match, the
            ' method returns an empty list, not Nothing.
            While lDBDataReader.Read
                Dim lSubGrupoContaDRE As New SubGrupoContaDREBO(BDados)
                With lSubGrupoContaDRE
                    If lDBDataReader("Cd_GrupoContaDRE") Is DBNull.Value Then .CdGrupoContaDRE = 0 Else .CdGrupoContaDRE = CType(lDBDataReader("Cd_GrupoContaDRE"), Integer)
                    If lDBDataReader("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = 0 Else .CdPessoaUsuaria = CType(lDBDataReader("Cd_PessoaUsuaria"), Integer)
                    If lDBDataReader("Cd_SubGrupoContaDRE") Is DBNull.Value Then .CdSubGrupoContaDRE = 0 Else .CdSubGrupoContaDRE = CType(lDBDataReader("Cd_SubGrupoContaDRE"), Integer)
                    If lDBDataReader("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = False Else .IcSincronizado = CBool(lDBDataReader("Ic_Sincronizado"))
                    If lDBDataReader("Nm_SubGrupoContaDRE") Is DBNull.Value Then .NmSubGrupoContaDRE = String.Empty Else .NmSubGrupoContaDRE = CType(lDBDataReader("Nm_SubGrupoContaDRE"), String)
                    ' Unlike the other columns, No_CheckSum is assigned without an explicit
                    ' conversion, so the target property's type decides the implicit conversion.
                    If lDBDataReader("No_CheckSum") Is DBNull.Value Then .NoCheckSum = 0 Else .NoCheckSum = lDBDataReader("No_CheckSum")
                End With
                lSubGrupoContaDREBO.Add(lSubGrupoContaDRE)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' The Finally block closes the connection and the reader on both success and failure.
            BDados.FecharConexao()
            If lDBDataReader IsNot Nothing Then
                lDBDataReader.Close()
            End If
        End Try

        Return lSubGrupoContaDREBO

    End Function

    ''' <summary>
    ''' Returns Nothing when the reader yields no row; when several rows match, only the first is
    ''' mapped.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer,
                          ByRef CdSubGrupoContaDRE As Integer) As SubGrupoContaDREBO

        ' Uses a non-short-circuit And on two comparisons with 0, so the method throws only when
        ' both codes are 0; a single non-zero code is enough to query.
        If CdPessoaUsuaria = Nothing And CdSubGrupoContaDRE = Nothing Then Throw New Exception("Erro na consulta da SubGrupoContaDRE, não foi informado o código para pesquisa")

        Dim subGrupoContaDREDAL As ISubGrupoContaDREDAL = FabricaDeDados.FabricarSubGrupoContaDREDAL
        ' Declared without an initializer, so it stays Nothing if _obter throws, and the IsNot
        ' Nothing test in Finally skips the Close call.
        Dim lDBDataReader As Data.Common.DbDataReader
        Dim lSubGrupoContaDREBO As SubGrupoContaDREBO = Nothing

        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            lDBDataReader = subGrupoContaDREDAL._obter(BDados, CdPessoaUsuaria, CdSubGrupoContaDRE)

            If lDBDataReader.Read Then
                lSubGrupoContaDREBO = New SubGrupoContaDREBO(BDados)
                With lSubGrupoContaDREBO
                    If lDBDataReader("Cd_GrupoContaDRE") Is DBNull.Value Then .CdGrupoContaDRE = 0 Else .CdGrupoContaDRE = CType(lDBDataReader("Cd_GrupoContaDRE"), Integer)
                    If lDBDataReader("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = 0 Else .CdPessoaUsuaria = CType(lDBDataReader("Cd_PessoaUsuaria"), Integer)
                    If lDBDataReader("Cd_SubGrupoContaDRE") Is DBNull.Value Then .CdSubGrupoContaDRE = 0 Else .CdSubGrupoContaDRE = CType(lDBDataReader("Cd_SubGrupoContaDRE"), Integer)
                    If lDBDataReader("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = False Else .IcSincronizado = CBool(lDBDataReader("Ic_Sincronizado"))
                    If lDBDataReader("Nm_SubGrupoContaDRE") Is DBNull.Value Then .NmSubGrupoContaDRE = String.Empty Else .NmSubGrupoContaDRE = CType(lDBDataReader("Nm_SubGrupoContaDRE"), String)
                    If lDBDataReader("No_CheckSum") Is DBNull.Value Then .NoCheckSum = 0 Else .NoCheckSum = lDBDataReader("No_CheckSum")
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If lDBDataReader IsNot Nothing Then
                lDBDataReader.Close()
            End If
        End Try

        Return lSubGrupoContaDREBO

    End Function

#Region "Métodos internos"
    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes the connection. The caller must
    ''' have BDados ready, for example while a transaction started elsewhere is open.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdGrupoContaDRE As Integer = Nothing _
                            , Optional ByVal CdPessoaUsuaria As Integer = Nothing _
                            , Optional ByVal CdSubGrupoContaDRE As Integer = Nothing _
                            , Optional ByVal NmSubGrupoContaDRE As String = "" _
                            ) As List(Of SubGrupoContaDREBO)

        Dim subGrupoContaDREDAL As ISubGrupoContaDREDAL = FabricaDeDados.FabricarSubGrupoContaDREDAL
        Dim lDBDataReader As Data.Common.DbDataReader = Nothing
        Dim lSubGrupoContaDREBO As New List(Of SubGrupoContaDREBO)

        Try
            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            lDBDataReader = subGrupoContaDREDAL._consultar(BDados, CdGrupoContaDRE, CdPessoaUsuaria, CdSubGrupoContaDRE, NmSubGrupoContaDRE)
            While lDBDataReader.Read
                Dim lSubGrupoContaDRE As New SubGrupoContaDREBO(BDados)
                With lSubGrupoContaDRE
                    If lDBDataReader("Cd_GrupoContaDRE") Is DBNull.Value Then .CdGrupoContaDRE = 0 Else .CdGrupoContaDRE = CType(lDBDataReader("Cd_GrupoContaDRE"), Integer)
                    If lDBDataReader("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = 0 Else .CdPessoaUsuaria = CType(lDBDataReader("Cd_PessoaUsuaria"), Integer)
                    If lDBDataReader("Cd_SubGrupoContaDRE") Is DBNull.Value Then .CdSubGrupoContaDRE = 0 Else .CdSubGrupoContaDRE = CType(lDBDataReader("Cd_SubGrupoContaDRE"), Integer)
                    If lDBDataReader("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = False Else .IcSincronizado = CBool(lDBDataReader("Ic_Sincronizado"))
                    If lDBDataReader("Nm_SubGrupoContaDRE") Is DBNull.Value Then .NmSubGrupoContaDRE = String.Empty Else .NmSubGrupoContaDRE = CType(lDBDataReader("Nm_SubGrupoContaDRE"), String)
                    If lDBDataReader("No_CheckSum") Is DBNull.Value Then .NoCheckSum = 0 Else .NoCheckSum = lDBDataReader("No_CheckSum")
                End With
                lSubGrupoContaDREBO.Add(lSubGrupoContaDRE)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection is left as the caller set it up.
            If lDBDataReader IsNot Nothing Then
                lDBDataReader.Close()
            End If
        End Try

        Return lSubGrupoContaDREBO

    End Function
    ''' <summary>
    ''' Connection-neutral twin of Obter: same guard on two zero codes, same first-row mapping, and
    ''' the same Nothing result when nothing matches.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer,
                          ByRef CdSubGrupoContaDRE As Integer) As SubGrupoContaDREBO

        If CdPessoaUsuaria = Nothing And CdSubGrupoContaDRE = Nothing Then Throw New Exception("Erro na consulta da SubGrupoContaDRE, não foi informado o código para pesquisa")

        Dim subGrupoContaDREDAL As ISubGrupoContaDREDAL = FabricaDeDados.FabricarSubGrupoContaDREDAL
        Dim lDBDataReader As Data.Common.DbDataReader
        Dim lSubGrupoContaDREBO As SubGrupoContaDREBO = Nothing

        Try
            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            lDBDataReader = subGrupoContaDREDAL._obter(BDados, CdPessoaUsuaria, CdSubGrupoContaDRE)

            If lDBDataReader.Read Then
                lSubGrupoContaDREBO = New SubGrupoContaDREBO(BDados)
                With lSubGrupoContaDREBO
                    If lDBDataReader("Cd_GrupoContaDRE") Is DBNull.Value Then .CdGrupoContaDRE = 0 Else .CdGrupoContaDRE = CType(lDBDataReader("Cd_GrupoContaDRE"), Integer)
                    If lDBDataReader("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = 0 Else .CdPessoaUsuaria = CType(lDBDataReader("Cd_PessoaUsuaria"), Integer)
                    If lDBDataReader("Cd_SubGrupoContaDRE") Is DBNull.Value Then .CdSubGrupoContaDRE = 0 Else .CdSubGrupoContaDRE = CType(lDBDataReader("Cd_SubGrupoContaDRE"), Integer)
                    If lDBDataReader("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = False Else .IcSincronizado = CBool(lDBDataReader("Ic_Sincronizado"))
                    If lDBDataReader("Nm_SubGrupoContaDRE") Is DBNull.Value Then .NmSubGrupoContaDRE = String.Empty Else .NmSubGrupoContaDRE = CType(lDBDataReader("Nm_SubGrupoContaDRE"), String)
                    If lDBDataReader("No_CheckSum") Is DBNull.Value Then .NoCheckSum = 0 Else .NoCheckSum = lDBDataReader("No_CheckSum")
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If lDBDataReader IsNot Nothing Then
                lDBDataReader.Close()
            End If
        End Try

        Return lSubGrupoContaDREBO

    End Function
#End Region

    ''' <summary>
    ''' Saves a batch in one new transaction. Only items whose FoiAtualizado returns True are
    ''' written, so unchanged items are skipped. An empty list completes an empty transaction.
    ''' </summary>
    Public Sub Salvar(ByRef SubGrupoContaDREBO As List(Of SubGrupoContaDREBO))

        Try
            'Dar um begin Trans e gravar todos os itens que estiverem com Status
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            ' The check connection is closed so that the connection is reopened below while the
            ' TransactionScope is ambient.
            BDados.FecharConexao()

            ' RequiresNew starts a transaction independent of any outer ambient one, so these
            ' writes commit or roll back on their own.
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each lSubGrupoContaDRE As SubGrupoContaDREBO In SubGrupoContaDREBO
                    If lSubGrupoContaDRE.FoiAtualizado() Then
                        ' Rebinds each item to this instance's connection before saving, since an
                        ' item may have been created with a different BancoDeDados.
                        lSubGrupoContaDRE.DefinirBDados(BDados)
                        lSubGrupoContaDRE._salvar()
                    End If
                Next
                ' When any _salvar throws, this line is skipped, and disposing the scope at End
                ' Using rolls back every write already made in the loop.
                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item form of the batch Salvar. It writes the object whether or not it reports
    ''' changes, inside its own new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef SubGrupoContaDREBO As SubGrupoContaDREBO)
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()


            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                SubGrupoContaDREBO.DefinirBDados(BDados)
                SubGrupoContaDREBO._salvar()

                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()

        End Try
    End Sub
    ''' <summary>
    ''' Returns a new object bound to BDados. The connection is closed in Finally after the Return
    ''' value is computed, so the object comes back with the connection closed.
    ''' </summary>
    Public Function Novo() As SubGrupoContaDREBO
        Dim lSubGrupoContaDREBO As SubGrupoContaDREBO

        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            lSubGrupoContaDREBO = New SubGrupoContaDREBO(BDados)
            Return lSubGrupoContaDREBO
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns the integer from _incluir. This runs on a plain open connection with no
    ''' TransactionScope, unlike Salvar and Excluir.
    ''' </summary>
    Public Function Incluir(ByRef SubGrupoContaDRE As SubGrupoContaDREBO) As Integer
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Incluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            SubGrupoContaDRE.DefinirBDados(BDados)
            Return SubGrupoContaDRE._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Like Incluir, this calls _alterar directly on the open connection, with no TransactionScope
    ''' around it.
    ''' </summary>
    Public Sub Alterar(ByRef SubGrupoContaDRE As SubGrupoContaDREBO)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            SubGrupoContaDRE.DefinirBDados(BDados)
            SubGrupoContaDRE._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()

        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list, without any FoiAtualizado filter, inside one new
    ''' transaction; a failure on any item rolls back the earlier deletions in the batch.
    ''' </summary>
    Public Sub Excluir(ByRef SubGrupoContaDREBO As List(Of SubGrupoContaDREBO), Optional ByVal IcSincronizando As Boolean = False)


        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()


            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each lSubGrupoContaDRE As SubGrupoContaDREBO In SubGrupoContaDREBO
                    lSubGrupoContaDRE.DefinirBDados(BDados)
                    lSubGrupoContaDRE._excluir()
                Next

                ' Reached only when every _excluir succeeded; otherwise End Using disposes the
                ' scope without committing.
                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try


    End Sub
    ''' <summary>
    ''' Single-item delete using the same close, reopen inside TransactionScope and commit pattern
    ''' as the batch overload.
    ''' </summary>
    Public Sub Excluir(ByRef SubGrupoContaDREBO As SubGrupoContaDREBO, Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()

            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                SubGrupoContaDREBO.DefinirBDados(BDados)
                SubGrupoContaDREBO._excluir()


                transacao.Complete()
            End Using


        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

#Region "Métodos privados"

    ''' <summary>
    ''' Loads the user through Contexto with the current connection, which is why callers open
    ''' BDados before calling this. It returns True for the five operation names listed. Any other
    ''' string throws an ErroGenericoException that names the operation instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim result As Boolean = False
        Dim lUsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                result = True
            Case "Incluir"
                result = True
            Case "Alterar"
                result = True
            Case "Excluir"
                result = True
            Case "Imprimir"
                result = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return result
    End Function

#End Region

#End Region


End Class
