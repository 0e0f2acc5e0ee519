' Provides the business-layer entry point for reading, saving, creating, altering and deleting
' CondicaoDeUsoCorrecaoCteBO records for one system module and user. Each public method opens the
' shared BancoDeDados connection, asks _acessoPermitido for the matching operation, then hands the
' work to a DAL from FabricaDeDados or to the business object's own _salvar, _incluir, _alterar or
' _excluir. The connection is closed in a Finally block. Reader rows are mapped into business
' objects with DBNull replaced by defaults. Batch save and delete close the connection, then
' reopen it inside a RequiresNew TransactionScope, so the whole batch commits or rolls back
' together.
Imports BriviLio.Valor.Comum
Imports System.Data.Common


Public Class CondicaoDeUsoCorrecaoCteBP

    ''' <summary>
    ''' Database handle shared by every method and handed to each business object through its
    ''' constructor or DefinirBDados, so the objects run on the same connection this class opens and
    ''' closes.
    ''' </summary>
    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    ''' <summary>
    ''' Identity of the calling user; _acessoPermitido passes it to Contexto._obterUsuario before
    ''' any operation is checked.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Construtor
    ''' </summary>
    Public Sub New()
        ' Always throws, so an instance can only be built through one of the constructors that
        ' supply a module and user.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe CondicaoDeUsoCorrecaoCteBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Both arguments are ByRef, so callers must pass assignable variables. A module value not
    ''' listed in the Select Case leaves BDados as Nothing, and the first call to AbrirConexao on it
    ''' would then fail.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        MyBase.New()
        ' Each listed module builds a BancoDeDados for that same module with an empty string as
        ' the second argument.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.AutorizaFact
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.AutorizaFact, "")
            Case Enumerador.ModuloSistema.AutorizaMei
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.AutorizaMei, "")
            Case Enumerador.ModuloSistema.AutorizaPlus
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.AutorizaPlus, "")
            Case Enumerador.ModuloSistema.AutorizaPro
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.AutorizaPro, "")
            Case Enumerador.ModuloSistema.AutorizaStd
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.AutorizaStd, "")
            Case Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")
            Case Enumerador.ModuloSistema.TotalGerencial
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.TotalGerencial, "")
            Case Enumerador.ModuloSistema.TotalLoja
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.TotalLoja, "")
            Case Enumerador.ModuloSistema.TotalRestaurante
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.TotalRestaurante, "")
            Case Enumerador.ModuloSistema.ValorAutoDeveloper
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorAutoDeveloper, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados that already exists instead of creating one. The instance then shares
    ''' that connection with the code that built it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        MyBase.New()
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub


    Public Event AndamentoCondicaoDeUsoCorrecaoCte(ByVal DsAndamento As String)

    ''' <summary>
    ''' Both filters default to 0 and are passed to the DAL unchanged. The DAL decides what 0 means.
    ''' The result is an empty list, never Nothing, when the reader yields no rows.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdCondecaoDeUsoCorrecaoCte As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of CondicaoDeUsoCorrecaoCteBO)
        Dim iCondicaoDeUsoCorrecaoCteDAL As ICondicaoDeUsoCorrecaoCteDAL = FabricaDeDados.FabricarCondicaoDeUsoCorrecaoCteDAL
        Dim defaultReader As DbDataReader = Nothing
        Dim listaCondicaoDeUsoCorrecaoCteBO As New List(Of CondicaoDeUsoCorrecaoCteBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido
            ' queries Contexto through BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            'Executar o consultar no DAL
            defaultReader = iCondicaoDeUsoCorrecaoCteDAL._consultar(BDados, CdCondecaoDeUsoCorrecaoCte, CdPessoaUsuaria)

            'Transformar o DataReader em CondicaoDeUsoCorrecaoCteBO

            While defaultReader.Read
                ' Each row becomes a new business object bound to BDados, so later saves from it
                ' use this module's database.
                Dim oCondicaoDeUsoCorrecaoCteBO As New CondicaoDeUsoCorrecaoCteBO(BDados)
                With oCondicaoDeUsoCorrecaoCteBO
                    ' Every column is read by name and NULL maps to a default: 0 for the integer
                    ' codes and checksum, String.Empty for the description, False for the sync
                    ' flag. For example, a row with Cd_PessoaUsuaria NULL yields CdPessoaUsuaria =
                    ' 0.
                    If defaultReader.Item("Cd_CondecaoDeUsoCorrecaoCte") IsNot DBNull.Value Then
                        .CdCondecaoDeUsoCorrecaoCte = CType(defaultReader.Item("Cd_CondecaoDeUsoCorrecaoCte"), Int32)
                    Else
                        .CdCondecaoDeUsoCorrecaoCte = 0
                    End If

                    If defaultReader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(defaultReader.Item("Cd_PessoaUsuaria"), Int32)
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If defaultReader.Item("Ds_CondicaoDeUsoCorrecaoCte") IsNot DBNull.Value Then
                        .DsCondicaoDeUsoCorrecaoCte = CType(defaultReader.Item("Ds_CondicaoDeUsoCorrecaoCte"), String)
                    Else
                        .DsCondicaoDeUsoCorrecaoCte = String.Empty
                    End If

                    If defaultReader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(defaultReader.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If defaultReader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(defaultReader.Item("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                listaCondicaoDeUsoCorrecaoCteBO.Add(oCondicaoDeUsoCorrecaoCteBO)
            End While


        Catch ex As Exception
            ' The caught exception is thrown again, so callers see the original failure, including
            ' the permission ErroGenericoException.
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection is closed and the reader, if one
            ' was obtained, is closed even when mapping a column throws.
            BDados.FecharConexao()
            If defaultReader IsNot Nothing Then defaultReader.Close()
        End Try

        Return listaCondicaoDeUsoCorrecaoCteBO
    End Function

    ''' <summary>
    ''' Rejects the call only when both codes are 0, because And evaluates both sides. For example,
    ''' (0, 5) proceeds to the DAL, while (0, 0) throws before any connection is opened. Returns
    ''' Nothing when the DAL reader has no row.
    ''' </summary>
    Public Function Obter(ByRef CdCondecaoDeUsoCorrecaoCte As Integer, ByRef CdPessoaUsuaria As Integer) As CondicaoDeUsoCorrecaoCteBO
        If CdCondecaoDeUsoCorrecaoCte = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da CondicaoDeUsoCorrecaoCte, não foi informado o código para pesquisa")
        End If

        Dim iCondicaoDeUsoCorrecaoCteDAL As ICondicaoDeUsoCorrecaoCteDAL = FabricaDeDados.FabricarCondicaoDeUsoCorrecaoCteDAL
        Dim oCondicaoDeUsoCorrecaoCteBO As CondicaoDeUsoCorrecaoCteBO = Nothing
        Dim defaultReader As DbDataReader
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' Only the first row is read. Any further rows from the DAL are ignored.
            defaultReader = iCondicaoDeUsoCorrecaoCteDAL._obter(BDados, CdCondecaoDeUsoCorrecaoCte, CdPessoaUsuaria)

            'Transformar o DataReader em CondicaoDeUsoCorrecaoCteBO

            If defaultReader.Read Then
                ' The object is created only after a row exists, which is why the method can
                ' return Nothing.
                oCondicaoDeUsoCorrecaoCteBO = New CondicaoDeUsoCorrecaoCteBO(BDados)

                With oCondicaoDeUsoCorrecaoCteBO
                    If defaultReader.Item("Cd_CondecaoDeUsoCorrecaoCte") IsNot DBNull.Value Then
                        .CdCondecaoDeUsoCorrecaoCte = CType(defaultReader.Item("Cd_CondecaoDeUsoCorrecaoCte"), Int32)
                    Else
                        .CdCondecaoDeUsoCorrecaoCte = 0
                    End If

                    If defaultReader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(defaultReader.Item("Cd_PessoaUsuaria"), Int32)
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If defaultReader.Item("Ds_CondicaoDeUsoCorrecaoCte") IsNot DBNull.Value Then
                        .DsCondicaoDeUsoCorrecaoCte = CType(defaultReader.Item("Ds_CondicaoDeUsoCorrecaoCte"), String)
                    Else
                        .DsCondicaoDeUsoCorrecaoCte = String.Empty
                    End If

                    If defaultReader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(defaultReader.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If defaultReader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(defaultReader.Item("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If defaultReader IsNot Nothing Then defaultReader.Close()
        End Try

        Return oCondicaoDeUsoCorrecaoCteBO
    End Function

    ''' <summary>
    ''' Works like Consultar but never opens or closes BDados. It is meant for code that already
    ''' holds an open connection or transaction on the same BancoDeDados, for example an instance
    ''' built with the Friend constructor.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdCondecaoDeUsoCorrecaoCte As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of CondicaoDeUsoCorrecaoCteBO)
        Dim iCondicaoDeUsoCorrecaoCteDAL As ICondicaoDeUsoCorrecaoCteDAL = FabricaDeDados.FabricarCondicaoDeUsoCorrecaoCteDAL
        Dim defaultReader As DbDataReader = Nothing
        Dim listaCondicaoDeUsoCorrecaoCteBO As New List(Of CondicaoDeUsoCorrecaoCteBO)
        Try
            ' The permission check still runs here and reaches Contexto through BDados, so BDados
            ' must already be usable when this is called.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            'Executar o consultar no DAL
            defaultReader = iCondicaoDeUsoCorrecaoCteDAL._consultar(BDados, CdCondecaoDeUsoCorrecaoCte, CdPessoaUsuaria)

            'Transformar o DataReader em CondicaoDeUsoCorrecaoCteBO

            While defaultReader.Read
                Dim oCondicaoDeUsoCorrecaoCteBO As New CondicaoDeUsoCorrecaoCteBO(BDados)
                With oCondicaoDeUsoCorrecaoCteBO
                    If defaultReader.Item("Cd_CondecaoDeUsoCorrecaoCte") IsNot DBNull.Value Then
                        .CdCondecaoDeUsoCorrecaoCte = CType(defaultReader.Item("Cd_CondecaoDeUsoCorrecaoCte"), Int32)
                    Else
                        .CdCondecaoDeUsoCorrecaoCte = 0
                    End If

                    If defaultReader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(defaultReader.Item("Cd_PessoaUsuaria"), Int32)
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If defaultReader.Item("Ds_CondicaoDeUsoCorrecaoCte") IsNot DBNull.Value Then
                        .DsCondicaoDeUsoCorrecaoCte = CType(defaultReader.Item("Ds_CondicaoDeUsoCorrecaoCte"), String)
                    Else
                        .DsCondicaoDeUsoCorrecaoCte = String.Empty
                    End If

                    If defaultReader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(defaultReader.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If defaultReader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(defaultReader.Item("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                listaCondicaoDeUsoCorrecaoCteBO.Add(oCondicaoDeUsoCorrecaoCteBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed. The connection stays in whatever state the caller left
            ' it.
            If defaultReader IsNot Nothing Then defaultReader.Close()
        End Try

        Return listaCondicaoDeUsoCorrecaoCteBO
    End Function

    ''' <summary>
    ''' Same single-row lookup and both-zero rule as Obter, but the caller owns the connection's
    ''' lifetime.
    ''' </summary>
    Friend Function _obter(ByRef CdCondecaoDeUsoCorrecaoCte As Integer, ByRef CdPessoaUsuaria As Integer) As CondicaoDeUsoCorrecaoCteBO
        If CdCondecaoDeUsoCorrecaoCte = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da CondicaoDeUsoCorrecaoCte, não foi informado o código para pesquisa")
        End If

        Dim iCondicaoDeUsoCorrecaoCteDAL As ICondicaoDeUsoCorrecaoCteDAL = FabricaDeDados.FabricarCondicaoDeUsoCorrecaoCteDAL
        Dim oCondicaoDeUsoCorrecaoCteBO As CondicaoDeUsoCorrecaoCteBO = Nothing
        Dim defaultReader As DbDataReader
        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' The reader is read inside the caller's open connection, so results can include
            ' changes made earlier in the caller's transaction.
            defaultReader = iCondicaoDeUsoCorrecaoCteDAL._obter(BDados, CdCondecaoDeUsoCorrecaoCte, CdPessoaUsuaria)

            'Transformar o DataReader em CondicaoDeUsoCorrecaoCteBO

            If defaultReader.Read Then
                oCondicaoDeUsoCorrecaoCteBO = New CondicaoDeUsoCorrecaoCteBO(BDados)

                With oCondicaoDeUsoCorrecaoCteBO
                    If defaultReader.Item("Cd_CondecaoDeUsoCorrecaoCte") IsNot DBNull.Value Then
                        .CdCondecaoDeUsoCorrecaoCte = CType(defaultReader.Item("Cd_CondecaoDeUsoCorrecaoCte"), Int32)
                    Else
                        .CdCondecaoDeUsoCorrecaoCte = 0
                    End If

                    If defaultReader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(defaultReader.Item("Cd_PessoaUsuaria"), Int32)
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If defaultReader.Item("Ds_CondicaoDeUsoCorrecaoCte") IsNot DBNull.Value Then
                        .DsCondicaoDeUsoCorrecaoCte = CType(defaultReader.Item("Ds_CondicaoDeUsoCorrecaoCte"), String)
                    Else
                        .DsCondicaoDeUsoCorrecaoCte = String.Empty
                    End If

                    If defaultReader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(defaultReader.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If defaultReader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(defaultReader.Item("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If
        Catch ex As Exception
            Throw ex
        Finally
            If defaultReader IsNot Nothing Then defaultReader.Close()
        End Try

        Return oCondicaoDeUsoCorrecaoCteBO
    End Function

    ''' <summary>
    ''' Saves, in one transaction, only the objects whose FoiAtualizado flag is set. Unchanged items
    ''' are skipped without a database call.
    ''' </summary>
    Public Sub Salvar(ByRef CondicaoDeUsoCorrecaoCteBO As List(Of CondicaoDeUsoCorrecaoCteBO))
        Try
            ' The first open exists only for the permission check. The connection is closed again
            ' right after so it can be reopened inside the new transaction scope.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            'abre uma transação
            BDados.FecharConexao()
            ' RequiresNew starts a fresh ambient transaction even if the caller already has one.
            ' The connection is reopened inside it so the saves take part in this transaction.
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each oCondicaoDeUsoCorrecaoCteBO As CondicaoDeUsoCorrecaoCteBO In CondicaoDeUsoCorrecaoCteBO
                    ' DefinirBDados rebinds each object to this BancoDeDados before _salvar, so
                    ' objects created by another BP instance still write through the connection
                    ' opened in this scope.
                    If oCondicaoDeUsoCorrecaoCteBO.FoiAtualizado Then
                        oCondicaoDeUsoCorrecaoCteBO.DefinirBDados(BDados)
                        oCondicaoDeUsoCorrecaoCteBO._salvar()
                    End If
                Next
                ' Complete marks the transaction for commit when the scope is disposed. If any
                ' _salvar throws first, the scope is disposed without Complete and every save in
                ' the batch is rolled back.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed after the scope has ended, whether the batch committed or
            ' not.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object form of Salvar. Unlike the list form, it calls _salvar without checking
    ''' FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef CondicaoDeUsoCorrecaoCteBO As CondicaoDeUsoCorrecaoCteBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            'abre uma transação
            BDados.FecharConexao()
            ' Same close, RequiresNew, then reopen sequence as the list version, so one _salvar
            ' runs in its own transaction.
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                CondicaoDeUsoCorrecaoCteBO.DefinirBDados(BDados)
                CondicaoDeUsoCorrecaoCteBO._salvar()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Checks the "Incluir" permission and returns an unsaved object already bound to BDados.
    ''' Nothing is written until Incluir, Salvar or Alterar is called with it.
    ''' </summary>
    Public Function Novo() As CondicaoDeUsoCorrecaoCteBO
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            ' The Finally block closes the connection after the return value is built, so the
            ' returned object holds a closed BancoDeDados until a later call opens it.
            Return New CondicaoDeUsoCorrecaoCteBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns the integer produced by the object's _incluir. No TransactionScope is created here,
    ''' so the insert runs on the plain connection.
    ''' </summary>
    Public Function Incluir(ByRef CondicaoDeUsoCorrecaoCte As CondicaoDeUsoCorrecaoCteBO) As Integer
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

            CondicaoDeUsoCorrecaoCte.DefinirBDados(BDados)
            ' DefinirBDados on the line above makes the insert use this instance's connection,
            ' which is open at this point.
            Return CondicaoDeUsoCorrecaoCte._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Alteration runs without a TransactionScope and uses the "Alterar" permission, the same one
    ''' both Salvar overloads check.
    ''' </summary>
    Public Sub Alterar(ByRef CondicaoDeUsoCorrecaoCte As CondicaoDeUsoCorrecaoCteBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            CondicaoDeUsoCorrecaoCte.DefinirBDados(BDados)
            CondicaoDeUsoCorrecaoCte._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every object in the list inside one RequiresNew transaction, with no check of
    ''' FoiAtualizado. A failure on any item rolls back all deletions in the batch.
    ''' </summary>
    Public Sub Excluir(ByRef CondicaoDeUsoCorrecaoCteBO As List(Of CondicaoDeUsoCorrecaoCteBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            'abre uma transação
            BDados.FecharConexao()
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Each object is rebound to this connection before _excluir, so all deletions
                ' enlist in the same scope.
                For Each oCondicaoDeUsoCorrecaoCteBO As CondicaoDeUsoCorrecaoCteBO In CondicaoDeUsoCorrecaoCteBO
                    oCondicaoDeUsoCorrecaoCteBO.DefinirBDados(BDados)
                    oCondicaoDeUsoCorrecaoCteBO._excluir()
                Next
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object deletion in its own RequiresNew transaction, following the same open, check,
    ''' close and reopen order as the list form.
    ''' </summary>
    Public Sub Excluir(ByRef CondicaoDeUsoCorrecaoCteBO As CondicaoDeUsoCorrecaoCteBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            'abre uma transação
            BDados.FecharConexao()
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                CondicaoDeUsoCorrecaoCteBO.DefinirBDados(BDados)
                CondicaoDeUsoCorrecaoCteBO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the current user through Contexto first, so an error there stops the operation before
    ''' any permission is decided.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim liberado As Boolean = False
        'Obter o usuário logado
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' The match is exact and case-sensitive. Each caller passes one of "Consultar", "Incluir",
        ' "Alterar" or "Excluir", and each of these, plus "Imprimir", currently sets liberado to
        ' True.
        Select Case dsMetodo
            Case "Consultar"
                'Implementação adicional de regras de permissão para consulta
                liberado = True
            Case "Incluir"
                'Implementação adicional de regras de permissão para incluir
                liberado = True
            Case "Alterar"
                'Implementação adicional de regras de permissão para alterar
                liberado = True
            Case "Excluir"
                'Implementação adicional de regras de permissão para excluir
                liberado = True
            Case "Imprimir"
                'Implementação adicional de regras de permissão para imprimir
                liberado = True
            ' Any other name throws instead of returning False. For example, "consultar" in lower
            ' case would raise this error rather than be refused quietly.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        ' False is returned only if a future branch leaves liberado unset. The callers turn False
        ' into their own ErroGenericoException.
        Return liberado

    End Function
End Class
