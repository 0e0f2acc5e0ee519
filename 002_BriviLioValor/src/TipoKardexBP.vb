' Provides the business-side entry points for reading, creating, saving and deleting TipoKardex
' records, delegating SQL work to an ITipoKardexDAL built by FabricaDeDados. Every TipoKardexBO it
' creates or persists is bound to the same BancoDeDados held by this instance. Public methods open
' the connection, run the permission check, do their work and close the connection in Finally. The
' Friend _consultar and _obter variants skip opening and closing, so they need a connection the
' caller already opened. Batch saves and deletes run inside a new TransactionScope so that a
' failure on any item commits none of them.
Imports System.Transactions
Imports BriviLio.Valor.Comum.Enumerador

Public Class TipoKardexBP

    ''' <summary>
    ''' Connection wrapper shared with every TipoKardexBO this class creates or persists, through
    ''' the BO constructor or DefinirBDados.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User data passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

    ''' <summary>
    ''' Always throws, so every instance has to be built with a module or with an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TipoKardexBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Classe de negócios que tem como objetivo: CLASSE PARA EFETUAR INTERAÇÕES COM O BANCO DE DADOS DA TABELA TIPOKARDEX   
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Each listed module gets its own BancoDeDados. A module value not listed here leaves
        ' _BDados as Nothing, and the first later call to BDados.AbrirConexao would then fail with
        ' a NullReferenceException.
        Select Case NoModuloSistema
            Case ModuloSistema.Erp
                Me._BDados = New BancoDeDados(ModuloSistema.Erp)
            Case ModuloSistema.Canhoto
                Me._BDados = New BancoDeDados(ModuloSistema.Canhoto)
            Case ModuloSistema.BaixaTitulo
                Me._BDados = New BancoDeDados(ModuloSistema.BaixaTitulo)
            Case ModuloSistema.WebSale
                Me._BDados = New BancoDeDados(ModuloSistema.WebSale)
            Case ModuloSistema.Cob
                Me._BDados = New BancoDeDados(ModuloSistema.Cob)
            Case ModuloSistema.Frota
                Me._BDados = New BancoDeDados(ModuloSistema.Frota)
            Case ModuloSistema.CobrePlus
                Me._BDados = New BancoDeDados(ModuloSistema.CobrePlus)
            Case ModuloSistema.GerenciadorDePrecovenda
                Me._BDados = New BancoDeDados(ModuloSistema.GerenciadorDePrecovenda)
            Case ModuloSistema.GerenciadorDeFluxodeCaixa
                Me._BDados = New BancoDeDados(ModuloSistema.GerenciadorDeFluxodeCaixa)
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already holds instead of creating one, so work done here
    ''' can share that caller's connection. This is the setup the Friend _consultar and _obter
    ''' methods expect.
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

    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Consulta TipoKardex conforme os critérios informados
    ''' </summary>
    ''' <param name="CdTipoKardex">Código do TipoKardex a ser utilizado como critério de consulta</param>
    ''' <param name="DsTipoKardex">Descrição do TipoKardex a ser utilizada como critério de consulta</param>
    ''' <returns>Dados de negócios da TipoKardex</returns>
    Public Function Consultar(Optional CdTipoKardex As Integer = 0, Optional DsTipoKardex As String = "") As List(Of TipoKardexBO)
        ' A new DAL instance is fabricated on every call, and no DAL state is kept between calls.
        Dim TipoKardexDAL As ITipoKardexDAL = FabricaDeDados.FabricarTipoKardexDAL()
        Dim dbReader As Common.DbDataReader = Nothing
        Dim TipoKardexsBO As New List(Of TipoKardexBO)
        Try
            ' The connection must be open before _acessoPermitido runs, because that check loads
            ' the user through Contexto._obterUsuario with this same BancoDeDados.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dbReader = TipoKardexDAL._consultar(Me.BDados, CdTipoKardex, DsTipoKardex)
            Do While dbReader.Read()
                Dim TipoKardexBO As New TipoKardexBO(Me.BDados)
                With TipoKardexBO
                    ' Each NULL column becomes a default value: 0 for the code and checksum, an
                    ' empty string for the description and False for the sync flag. For example, a
                    ' row with Ds_TipoKardex NULL and No_CheckSum 42 yields DsTipoKardex "" and
                    ' NoCheckSum 42.
                    If dbReader("Cd_TipoKardex") IsNot DBNull.Value Then
                        .CdTipoKardex = dbReader("Cd_TipoKardex")
                    Else
                        .CdTipoKardex = 0
                    End If
                    If dbReader("Ds_TipoKardex") IsNot DBNull.Value Then
                        .DsTipoKardex = dbReader("Ds_TipoKardex")
                    Else
                        .DsTipoKardex = String.Empty
                    End If

                    If dbReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dbReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If dbReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dbReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                TipoKardexsBO.Add(TipoKardexBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' The Finally block runs on success and on error. Here the connection is closed before
            ' the reader.
            Me.BDados.FecharConexao()
            If Not dbReader Is Nothing Then
                dbReader.Close()
            End If
        End Try
        ' When no rows match, the result is an empty list, never Nothing.
        Return TipoKardexsBO
    End Function

    Public Function Obter(ByRef CdTipoKardex As Integer) As TipoKardexBO
        ' A code of 0 is rejected before any database access, because 0 is also the value stored
        ' when the code column is NULL.
        If CdTipoKardex = 0 Then
            Throw New Exception("Erro na consulta da TipoKardex, não foi informado o código para pesquisa")
        End If
        Dim TipoKardexDAL As ITipoKardexDAL = FabricaDeDados.FabricarTipoKardexDAL()
        Dim dbReader As Common.DbDataReader
        Dim TipoKardexBO As TipoKardexBO = Nothing
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dbReader = TipoKardexDAL._obter(Me.BDados, CdTipoKardex)

            ' Only the first row is read, and any further rows are ignored.
            If dbReader.Read Then
                TipoKardexBO = New TipoKardexBO(Me.BDados)
                With TipoKardexBO
                    If dbReader("Cd_TipoKardex") IsNot DBNull.Value Then
                        .CdTipoKardex = dbReader("Cd_TipoKardex")
                    Else
                        .CdTipoKardex = 0
                    End If
                    If dbReader("Ds_TipoKardex") IsNot DBNull.Value Then
                        .DsTipoKardex = dbReader("Ds_TipoKardex")
                    Else
                        .DsTipoKardex = String.Empty
                    End If

                    If dbReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dbReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If dbReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dbReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not dbReader Is Nothing Then
                dbReader.Close()
            End If
        End Try
        ' Returns Nothing when no row exists for the code, so callers must test for Nothing before
        ' using the result.
        Return TipoKardexBO
    End Function

    ''' <summary>
    ''' Same row mapping as Consultar, but it neither opens nor closes the connection. The caller
    ''' must already have BDados open, both for the permission check and for the DAL query.
    ''' </summary>
    Friend Function _consultar(Optional CdTipoKardex As Integer = 0, Optional DsTipoKardex As String = "") As List(Of TipoKardexBO)
        Dim TipoKardexDAL As ITipoKardexDAL = FabricaDeDados.FabricarTipoKardexDAL()
        Dim dbReader As Common.DbDataReader = Nothing
        Dim TipoKardexsBO As New List(Of TipoKardexBO)
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dbReader = TipoKardexDAL._consultar(Me.BDados, CdTipoKardex, DsTipoKardex)
            Do While dbReader.Read()
                Dim TipoKardexBO As New TipoKardexBO(Me.BDados)
                With TipoKardexBO
                    If dbReader("Cd_TipoKardex") IsNot DBNull.Value Then
                        .CdTipoKardex = dbReader("Cd_TipoKardex")
                    Else
                        .CdTipoKardex = 0
                    End If
                    If dbReader("Ds_TipoKardex") IsNot DBNull.Value Then
                        .DsTipoKardex = dbReader("Ds_TipoKardex")
                    Else
                        .DsTipoKardex = String.Empty
                    End If

                    If dbReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dbReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If dbReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dbReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                TipoKardexsBO.Add(TipoKardexBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here, and the connection stays open for the caller.
            If Not dbReader Is Nothing Then
                dbReader.Close()
            End If
        End Try
        Return TipoKardexsBO
    End Function

    ''' <summary>
    ''' Same as Obter, including the rejection of a zero code and the Nothing result, but without
    ''' opening or closing the connection. This lets it run inside a caller's open connection or
    ''' transaction.
    ''' </summary>
    Friend Function _obter(ByRef CdTipoKardex As Integer) As TipoKardexBO
        If CdTipoKardex = 0 Then
            Throw New Exception("Erro na consulta da TipoKardex, não foi informado o código para pesquisa")
        End If
        Dim TipoKardexDAL As ITipoKardexDAL = FabricaDeDados.FabricarTipoKardexDAL()
        Dim dbReader As Common.DbDataReader
        Dim TipoKardexBO As TipoKardexBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dbReader = TipoKardexDAL._obter(Me.BDados, CdTipoKardex)

            If dbReader.Read Then
                TipoKardexBO = New TipoKardexBO(Me.BDados)
                With TipoKardexBO
                    If dbReader("Cd_TipoKardex") IsNot DBNull.Value Then
                        .CdTipoKardex = dbReader("Cd_TipoKardex")
                    Else
                        .CdTipoKardex = 0
                    End If
                    If dbReader("Ds_TipoKardex") IsNot DBNull.Value Then
                        .DsTipoKardex = dbReader("Ds_TipoKardex")
                    Else
                        .DsTipoKardex = String.Empty
                    End If

                    If dbReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dbReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If dbReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dbReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not dbReader Is Nothing Then
                dbReader.Close()
            End If
        End Try
        Return TipoKardexBO
    End Function

    ''' <summary>
    ''' Persiste as alterações realizada em uma coleção de objetos de negócio de TipoKardex no banco de dados
    ''' </summary>
    ''' <param name="TipoKardexBO">Coleção com objetos da TipoKardexBO a serem persistidos</param>
    Public Sub Salvar(ByRef TipoKardexBO As List(Of TipoKardexBO))
        Try
            ' The connection is opened here only for the permission check. It is closed again
            ' before the transaction begins, so that the check's connection is not the one used
            ' for writing.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            ' RequiresNew always starts a fresh transaction, even when an ambient one already
            ' exists. The connection opened inside the scope is the one the writes use.
            Using Tst As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each TipoKardex As TipoKardexBO In TipoKardexBO
                    ' Only items whose FoiAtualizado is True are written. For a list of three
                    ' where only the second is flagged, _salvar is called once.
                    If TipoKardex.FoiAtualizado Then
                        ' Rebinds each item to this instance's connection before saving, so the
                        ' save goes through the connection opened inside the scope.
                        TipoKardex.DefinirBDados(Me.BDados)
                        TipoKardex._salvar()
                    End If
                Next
                ' Complete is reached only if every _salvar succeeded. If an exception skips it,
                ' disposing the scope at End Using commits nothing.
                Tst.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection whether the transaction committed or not.
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Persiste as alterações realizada em um objeto da classe BO de TipoKardex no banco de dados
    ''' </summary>
    ''' <param name="TipoKardexBO">O objeto da TipoKardexBO a ser persistido</param>
    Public Sub Salvar(ByRef TipoKardexBO As TipoKardexBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            ' Same open, check, close and reopen-inside-scope order as the list overload, applied
            ' to a single object. No FoiAtualizado test is made here, so _salvar always runs.
            Using Tst As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                TipoKardexBO.DefinirBDados(Me.BDados)
                TipoKardexBO._salvar()
                Tst.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    Public Function Novo() As TipoKardexBO
        Try
            ' Opens the connection only so the permission check can load the user. The returned BO
            ' is bound to BDados but is not saved.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' Because the Return sits inside Try, the Finally block still closes the connection
            ' before the caller receives the object.
            Return New TipoKardexBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Insere no banco de dados um novo registro de TipoKardex com dados contidos em objeto de negócio
    ''' </summary>
    ''' <param name="TipoKardex">Dados de negócios da TipoKardex a ser persistida</param>
    ''' <returns>Identificador do registro gerado para o objeto no banco de dados</returns>
    Public Function Incluir(ByRef TipoKardex As TipoKardexBO) As Integer
        ' Unlike Salvar, the insert runs without a TransactionScope, on the connection opened
        ' here.
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            TipoKardex.DefinirBDados(Me.BDados)
            ' The returned Integer is whatever _incluir produces, which is the identifier of the
            ' new record.
            Return TipoKardex._incluir
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Persiste as alterações realizada em um dado objeto de negócio no banco de dados
    ''' </summary>
    ''' <param name="TipoKardex">Dados de negócios da TipoKardex com as alterações que devem ser persistidas</param>
    Public Sub Alterar(ByRef TipoKardex As TipoKardexBO)
        ' Runs the update through _alterar directly, with no transaction scope and no
        ' FoiAtualizado test.
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            TipoKardex.DefinirBDados(Me.BDados)
            TipoKardex._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exclui um registro da TipoKardex referente ao objeto de negócios informado
    ''' </summary>
    ''' <param name="TipoKardexBO">Coleção com objetos da TipoKardexBO a serem excluídos</param>
    Public Sub Excluir(ByRef TipoKardexBO As List(Of TipoKardexBO), Optional IcSincronizando As Boolean = False)
        ' Same open, check, close and reopen-inside-scope order as Salvar. Either all items are
        ' deleted or, if one fails, the scope is disposed without Complete.
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using Tst As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' Unlike Salvar, every item in the list is deleted, whether or not it was changed.
                For Each tipokardex As TipoKardexBO In TipoKardexBO
                    tipokardex.DefinirBDados(Me.BDados)
                    tipokardex._excluir()
                Next
                Tst.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Exclui um registro da TipoKardex referente ao objeto de negócios informado
    ''' </summary>
    ''' <param name="TipoKardexBO">O objeto da TipoKardexBO a ser excluído</param>
    Public Sub Excluir(ByRef TipoKardexBO As TipoKardexBO, Optional IcSincronizando As Boolean = False)
        ' Single-object delete inside its own RequiresNew transaction, with the connection opened
        ' inside the scope.
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using Tst As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                TipoKardexBO.DefinirBDados(Me.BDados)
                TipoKardexBO._excluir()
                Tst.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Handlers receive one string describing progress.
    ''' </summary>
    Public Event AndamentoTipoKardex(ByVal DsAndamento As String)


    ''' <summary>
    ''' Returns True for the method names Consultar, Incluir, Alterar, Excluir and Imprimir, and
    ''' throws for any other name. A misspelled name at a call site therefore fails with an
    ''' exception instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim icsucesso As Boolean = False
        ' Runs before the name is tested and uses BDados, so an open connection is needed even
        ' when the name is unknown.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        Select Case dsMetodo
            Case "Consultar"
                icsucesso = True
            Case "Incluir"
                icsucesso = True
            Case "Alterar"
                icsucesso = True
            Case "Excluir"
                icsucesso = True
            Case "Imprimir"
                icsucesso = True
            ' The unknown method name is placed into the message through String.Format, together
            ' with the text about contacting support.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select
        Return icsucesso
    End Function

End Class
