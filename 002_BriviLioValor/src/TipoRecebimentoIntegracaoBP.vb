' Wraps data access for TipoRecebimentoIntegracaoBO records. Reads go through a DAL obtained from
' FabricaDeDados, and each reader row is mapped into a BO that is bound to this class's
' BancoDeDados. Writes are delegated to the BO's own _incluir, _alterar, _salvar and _excluir
' after the BO receives the shared BancoDeDados through DefinirBDados. Public methods open the
' connection, check access through _acessoPermitido, do their work and close the connection in
' Finally. The Friend _consultar and _obter skip opening and closing, so they run on a connection
' the caller already holds. Batch saves and deletes reopen the connection inside a new
' TransactionScope so the whole batch commits as one unit.
Imports BriviLio.Valor.Comum
Imports System.Transactions
Imports System.ServiceModel

Public Class TipoRecebimentoIntegracaoBP
    ''' <summary>
    ''' Database handle shared by every DAL call and every BO this class creates or receives. It is
    ''' set only by the constructors; a module not listed in the Select Case leaves it unset.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' Always throws, which forces callers to pick a module-aware constructor.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TipoRecebimentoIntegracaoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the same module that was passed in, so the database used follows
    ''' the module. The module and user parameters are ByRef but are never reassigned here.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.ValorCtrc
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorCtrc)
            Case Enumerador.ModuloSistema.ValorNfs
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorNfs)
            Case Enumerador.ModuloSistema.ValorMdfe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorMdfe)
            Case Enumerador.ModuloSistema.ValorGuia
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorGuia)
            Case Enumerador.ModuloSistema.soc
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.soc)
            Case Enumerador.ModuloSistema.RemessaBancaria
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.RemessaBancaria)
            Case Enumerador.ModuloSistema.ImportarExtrato
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ImportarExtrato)
            Case Enumerador.ModuloSistema.Certidao
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Certidao)
            Case Enumerador.ModuloSistema.ValorMDFeApp
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorMDFeApp)
            Case Enumerador.ModuloSistema.ValorCTeApp
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorCTeApp)
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados that already exists instead of creating one. Code in the same assembly
    ''' can then share its open connection with the Friend _consultar and _obter, which never open
    ''' or close it themselves.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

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

    Public Event AndamentoTipoRecebimentoIntegracao(ByVal DsAndamento As String)

    ''' <summary>
    ''' An omitted CdTipoRecebimento arrives as 0, because Nothing for Byte is 0, and is passed
    ''' unchanged to the DAL's _consultar. The method returns an empty list when the reader has no
    ''' rows, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdTipoRecebimento As Byte = Nothing) As List(Of TipoRecebimentoIntegracaoBO)

        Dim DALFactory As ITipoRecebimentoIntegracaoDAL = FabricaDeDados.FabricarTipoRecebimentoIntegracaoDAL
        Dim DadosConsulta As Common.DbDataReader = Nothing
        Dim TipoRecebimentoIntegracaoListaBO As New List(Of TipoRecebimentoIntegracaoBO)

        Try

            ' The connection must be open before the permission check, because _acessoPermitido
            ' loads the user through Contexto using BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido(NameOf(Consultar)) Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            DadosConsulta = DALFactory._consultar(BDados, CdTipoRecebimento)
            Do While DadosConsulta.Read

                ' Each row gets its own BO bound to BDados, so later writes made through that BO
                ' use this same database handle.
                Dim TipoRecebimentoIntegracaoBO As New TipoRecebimentoIntegracaoBO(BDados)
                With TipoRecebimentoIntegracaoBO
                    ' Null columns map to defaults instead of raising cast errors. Codes get
                    ' Nothing (their type's default), Ic_Sincronizado gets False and No_CheckSum
                    ' gets 0, so a null row and a row holding real zeros look the same.
                    If DadosConsulta("Cd_Operadora") IsNot DBNull.Value Then
                        .CdOperadora = DadosConsulta("Cd_Operadora")
                    Else
                        .CdOperadora = Nothing
                    End If

                    If DadosConsulta("Cd_TipoRecebimento") IsNot DBNull.Value Then
                        .CdTipoRecebimento = DadosConsulta("Cd_TipoRecebimento")
                    Else
                        .CdTipoRecebimento = Nothing
                    End If

                    If DadosConsulta("Cd_TipoRecebimentoIntegracao") IsNot DBNull.Value Then
                        .CdTipoRecebimentoIntegracao = DadosConsulta("Cd_TipoRecebimentoIntegracao")
                    Else
                        .CdTipoRecebimentoIntegracao = Nothing
                    End If

                    If DadosConsulta("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DadosConsulta("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If DadosConsulta("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DadosConsulta("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                TipoRecebimentoIntegracaoListaBO.Add(TipoRecebimentoIntegracaoBO)

            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs even when the permission check or the mapping throws, so the connection is
            ' released and the reader is closed on every path.
            BDados.FecharConexao()
            If DadosConsulta IsNot Nothing Then
                DadosConsulta.Close()
            End If
        End Try

        Return TipoRecebimentoIntegracaoListaBO

    End Function

    ''' <summary>
    ''' Reads at most one row. A code of 0, which is what Nothing means for Byte, is rejected before
    ''' any database access. The method returns Nothing when the DAL yields no row.
    ''' </summary>
    Public Function Obter(ByRef CdTipoRecebimento As Byte) As TipoRecebimentoIntegracaoBO
        If CdTipoRecebimento = Nothing Then
            Throw New Exception("Erro na consulta da TipoRecebimentoIntegracao, não foi informado o código para pesquisa")
        End If

        Dim DALFactory As ITipoRecebimentoIntegracaoDAL = FabricaDeDados.FabricarTipoRecebimentoIntegracaoDAL
        Dim DadosConsulta As Common.DbDataReader
        Dim TipoRecebimentoIntegracaoBO As TipoRecebimentoIntegracaoBO = Nothing

        Try

            BDados.AbrirConexao()

            ' Checked under the name Consultar, so single reads follow the same permission as list
            ' reads.
            If Not _acessoPermitido(NameOf(Consultar)) Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            DadosConsulta = DALFactory._obter(BDados, CdTipoRecebimento)
            If DadosConsulta.Read Then

                TipoRecebimentoIntegracaoBO = New TipoRecebimentoIntegracaoBO(BDados)
                With TipoRecebimentoIntegracaoBO
                    If DadosConsulta("Cd_Operadora") IsNot DBNull.Value Then
                        .CdOperadora = DadosConsulta("Cd_Operadora")
                    Else
                        .CdOperadora = Nothing
                    End If

                    If DadosConsulta("Cd_TipoRecebimento") IsNot DBNull.Value Then
                        .CdTipoRecebimento = DadosConsulta("Cd_TipoRecebimento")
                    Else
                        .CdTipoRecebimento = Nothing
                    End If

                    If DadosConsulta("Cd_TipoRecebimentoIntegracao") IsNot DBNull.Value Then
                        .CdTipoRecebimentoIntegracao = DadosConsulta("Cd_TipoRecebimentoIntegracao")
                    Else
                        .CdTipoRecebimentoIntegracao = Nothing
                    End If

                    If DadosConsulta("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DadosConsulta("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If DadosConsulta("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DadosConsulta("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            ' If AbrirConexao or the permission check throws, the reader was never assigned and is
            ' therefore not closed.
            If DadosConsulta IsNot Nothing Then
                DadosConsulta.Close()
            End If
        End Try

        Return TipoRecebimentoIntegracaoBO

    End Function

    ''' <summary>
    ''' Same row mapping as Consultar, but it neither opens nor closes BDados. The caller must
    ''' already have opened the connection, for example through the Friend constructor, and remains
    ''' responsible for closing it. Only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdTipoRecebimento As Byte = Nothing) As List(Of TipoRecebimentoIntegracaoBO)

        Dim DALFactory As ITipoRecebimentoIntegracaoDAL = FabricaDeDados.FabricarTipoRecebimentoIntegracaoDAL
        Dim DadosConsulta As Common.DbDataReader = Nothing
        Dim TipoRecebimentoIntegracaoListaBO As New List(Of TipoRecebimentoIntegracaoBO)

        Try


            If Not _acessoPermitido(NameOf(Consultar)) Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            DadosConsulta = DALFactory._consultar(BDados, CdTipoRecebimento)
            Do While DadosConsulta.Read

                Dim TipoRecebimentoIntegracaoBO As New TipoRecebimentoIntegracaoBO(BDados)
                With TipoRecebimentoIntegracaoBO
                    If DadosConsulta("Cd_Operadora") IsNot DBNull.Value Then
                        .CdOperadora = DadosConsulta("Cd_Operadora")
                    Else
                        .CdOperadora = Nothing
                    End If

                    If DadosConsulta("Cd_TipoRecebimento") IsNot DBNull.Value Then
                        .CdTipoRecebimento = DadosConsulta("Cd_TipoRecebimento")
                    Else
                        .CdTipoRecebimento = Nothing
                    End If

                    If DadosConsulta("Cd_TipoRecebimentoIntegracao") IsNot DBNull.Value Then
                        .CdTipoRecebimentoIntegracao = DadosConsulta("Cd_TipoRecebimentoIntegracao")
                    Else
                        .CdTipoRecebimentoIntegracao = Nothing
                    End If

                    If DadosConsulta("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DadosConsulta("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If DadosConsulta("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DadosConsulta("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                TipoRecebimentoIntegracaoListaBO.Add(TipoRecebimentoIntegracaoBO)

            Loop

        Catch ex As Exception
            Throw ex
        Finally
            If DadosConsulta IsNot Nothing Then
                DadosConsulta.Close()
            End If
        End Try

        Return TipoRecebimentoIntegracaoListaBO

    End Function

    ''' <summary>
    ''' Single-row counterpart of _consultar: it still rejects a code of 0 and returns Nothing when
    ''' there is no row, but it relies on the caller's open connection.
    ''' </summary>
    Friend Function _obter(ByRef CdTipoRecebimento As Byte) As TipoRecebimentoIntegracaoBO
        If CdTipoRecebimento = Nothing Then
            Throw New Exception("Erro na consulta da TipoRecebimentoIntegracao, não foi informado o código para pesquisa")
        End If

        Dim DALFactory As ITipoRecebimentoIntegracaoDAL = FabricaDeDados.FabricarTipoRecebimentoIntegracaoDAL
        Dim DadosConsulta As Common.DbDataReader
        Dim TipoRecebimentoIntegracaoBO As TipoRecebimentoIntegracaoBO = Nothing

        Try


            ' Access is checked even on this internal path, so the caller's user still has to load
            ' through Contexto on the shared connection.
            If Not _acessoPermitido(NameOf(Consultar)) Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            DadosConsulta = DALFactory._obter(BDados, CdTipoRecebimento)
            If DadosConsulta.Read Then

                TipoRecebimentoIntegracaoBO = New TipoRecebimentoIntegracaoBO(BDados)
                With TipoRecebimentoIntegracaoBO
                    If DadosConsulta("Cd_Operadora") IsNot DBNull.Value Then
                        .CdOperadora = DadosConsulta("Cd_Operadora")
                    Else
                        .CdOperadora = Nothing
                    End If

                    If DadosConsulta("Cd_TipoRecebimento") IsNot DBNull.Value Then
                        .CdTipoRecebimento = DadosConsulta("Cd_TipoRecebimento")
                    Else
                        .CdTipoRecebimento = Nothing
                    End If

                    If DadosConsulta("Cd_TipoRecebimentoIntegracao") IsNot DBNull.Value Then
                        .CdTipoRecebimentoIntegracao = DadosConsulta("Cd_TipoRecebimentoIntegracao")
                    Else
                        .CdTipoRecebimentoIntegracao = Nothing
                    End If

                    If DadosConsulta("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DadosConsulta("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If DadosConsulta("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DadosConsulta("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            If DadosConsulta IsNot Nothing Then
                DadosConsulta.Close()
            End If
        End Try

        Return TipoRecebimentoIntegracaoBO

    End Function

    ''' <summary>
    ''' Only items whose FoiAtualizado is True are written. The others are skipped without touching
    ''' the database, and an empty list completes the scope with no writes.
    ''' </summary>
    Public Sub Salvar(ByRef TipoRecebimentoIntegracaoBO As List(Of TipoRecebimentoIntegracaoBO))

        Try

            BDados.AbrirConexao()
            ' Permission is checked under the name Alterar, so saving needs the same right as
            ' editing.
            If Not _acessoPermitido(NameOf(Alterar)) Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            ' The connection opened for the permission check is closed and reopened inside the
            ' scope so that it enlists in the new transaction rather than running outside it.
            BDados.FecharConexao()
            ' RequiresNew starts a transaction that is independent of any ambient one, so an outer
            ' rollback does not undo a batch that has already completed here.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each Item As TipoRecebimentoIntegracaoBO In TipoRecebimentoIntegracaoBO
                    If Item.FoiAtualizado Then
                        With Item
                            ' Each item is rebound to this BP's BancoDeDados before it saves, so
                            ' every write in the batch uses the connection enlisted in the scope.
                            .DefinirBDados(BDados)
                            Item._salvar()
                        End With
                    End If
                Next
                ' Reached only if every _salvar succeeded. An exception leaves the Using block
                ' without Complete, and the transaction then rolls back all items saved so far.
                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Saves a single item inside its own transaction. Unlike the list overload, it does not check
    ''' FoiAtualizado, so the item is always passed to _salvar.
    ''' </summary>
    Public Sub Salvar(ByRef TipoRecebimentoIntegracaoBO As TipoRecebimentoIntegracaoBO)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido(NameOf(Alterar)) Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            BDados.FecharConexao()
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                With TipoRecebimentoIntegracaoBO
                    .DefinirBDados(BDados)
                    TipoRecebimentoIntegracaoBO._salvar()
                End With
                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Creating a blank record needs the Alterar permission. The returned BO is bound to BDados,
    ''' but the connection is closed again in Finally before the caller uses it.
    ''' </summary>
    Public Function Novo() As TipoRecebimentoIntegracaoBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido(NameOf(Alterar)) Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Return New TipoRecebimentoIntegracaoBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever integer the BO's _incluir produces. It runs without a TransactionScope, so
    ''' only the BO's own handling governs atomicity. Finally still closes the connection after the
    ''' Return inside the With block.
    ''' </summary>
    Public Function Incluir(ByRef TipoRecebimentoIntegracao As TipoRecebimentoIntegracaoBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido(NameOf(Incluir)) Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            With TipoRecebimentoIntegracao
                .DefinirBDados(BDados)
                Return TipoRecebimentoIntegracao._incluir
            End With
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one record on the plain connection, with no TransactionScope, under the Alterar
    ''' permission.
    ''' </summary>
    Public Sub Alterar(ByRef TipoRecebimentoIntegracao As TipoRecebimentoIntegracaoBO)

        Try

            BDados.AbrirConexao()
            If Not _acessoPermitido(NameOf(Alterar)) Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            With TipoRecebimentoIntegracao
                .DefinirBDados(BDados)
                TipoRecebimentoIntegracao._alterar()
            End With

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every item in the list, without filtering, inside one RequiresNew transaction. If
    ''' any _excluir throws, Complete is skipped and none of the deletions commit.
    ''' </summary>
    Public Sub Excluir(ByRef TipoRecebimentoIntegracaoBO As List(Of TipoRecebimentoIntegracaoBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido(NameOf(Excluir)) Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each TipoRecebimentoIntegracao As TipoRecebimentoIntegracaoBO In TipoRecebimentoIntegracaoBO
                    With TipoRecebimentoIntegracao
                        .DefinirBDados(BDados)
                        TipoRecebimentoIntegracao._excluir()
                    End With
                Next
                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item delete that follows the same close, reopen and scope pattern as the list
    ''' overload, so a failure rolls back that one deletion.
    ''' </summary>
    Public Sub Excluir(ByRef TipoRecebimentoIntegracaoBO As TipoRecebimentoIntegracaoBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido(NameOf(Excluir)) Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                With TipoRecebimentoIntegracaoBO
                    .DefinirBDados(BDados)
                    TipoRecebimentoIntegracaoBO._excluir()
                End With
                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' The check covers the names Consultar, Incluir, Alterar, Excluir and "Imprimir", and each of
    ''' these returns True. For example, Salvar passes NameOf(Alterar), which is "Alterar", and gets
    ''' True. Any other name throws instead of returning False, so the callers' own If Not branch
    ''' only runs if this Select Case changes.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim retorno As Boolean = False
        ' Runs on every call, before the method name is examined, so BDados must already be open.
        ' This is why each public method opens the connection before checking access.
        Dim usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case NameOf(Consultar)
                retorno = True
            Case NameOf(Incluir)
                retorno = True
            Case NameOf(Alterar)
                retorno = True
            Case NameOf(Excluir)
                retorno = True
            Case "Imprimir"
                retorno = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return retorno
    End Function

End Class
