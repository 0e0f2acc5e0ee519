' Loads and writes MFDIdentidadeECFBO records through a data-access object obtained from
' FabricaDeDados, checking an operation name through _acessoPermitido before every read or write.
' Reads turn each DbDataReader row into a BO, replacing database nulls with defaults. Writes hand
' this class's BancoDeDados to the BO through DefinirBDados and let the BO do the work with
' _salvar, _incluir, _alterar or _excluir. Public methods open and close the connection
' themselves, while the Friend _consultar and _obter leave connection handling to the calling BP.
' Batch saves and deletes, and the single-record Salvar and Excluir, run inside a new
' TransactionScope.
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Public Class MFDIdentidadeECFBP
#Region "Propriedades e Construtores"
    ''' <summary>
    ''' One database handle per instance, used for every query and passed to every BO this class
    ''' creates or writes, so all of them work on the same connection object.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' Always throws, so no instance can exist without a system module and a user.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe MFDIdentidadeECFBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Each listed module gets a BancoDeDados built for that same module with an empty second
    ''' argument; a module value not listed leaves _BDados as Nothing, and the first AbrirConexao
    ''' call would then fail with a null reference.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Desenvolvimento
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Desenvolvimento, "")
            Case Comum.Enumerador.ModuloSistema.Fire
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fire, "")
            Case Comum.Enumerador.ModuloSistema.PostgreSQL
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PostgreSQL, "")
            Case Comum.Enumerador.ModuloSistema.SQLServer
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SQLServer, "")
            Case Comum.Enumerador.ModuloSistema.MySQL
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MySQL, "")
            Case Comum.Enumerador.ModuloSistema.Valor1000
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Valor1000, "")
            Case Comum.Enumerador.ModuloSistema.ValorAPIs
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorAPIs, "")
            Case Comum.Enumerador.ModuloSistema.ValorNFCE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorNFCE, "")
            Case Comum.Enumerador.ModuloSistema.ValorECF
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorECF, "")
            Case Comum.Enumerador.ModuloSistema.ValorPOS
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorPOS, "")

        End Select

        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados the caller already owns instead of building one, so both objects share
    ''' one connection object and whatever state it is in.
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
    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region
#Region "Eventos"
    Public Event AndamentoMFDIdentidadeECF(ByVal DsAndamento As String)
#End Region
#Region "Métodos Públicos"
    ''' <summary>
    ''' An empty IDNumSerie is passed straight to the data layer, which decides whether that means
    ''' no filter. Returns an empty list, never Nothing, when no row matches.
    ''' </summary>
    Public Function Consultar(Optional ByVal IDNumSerie As String = "") As Generic.List(Of MFDIdentidadeECFBO)

        Dim iMFDIdentidadeECFDAL As IMFDIdentidadeECFDAL = FabricaDeDados.FabricarMFDIdentidadeECFDAL
        Dim rstMFDIdentidadeECF As DbDataReader = Nothing

        Dim ListaMFDIdentidadeECFBO As New Generic.List(Of MFDIdentidadeECFBO)

        Try
            Me.BDados.AbrirConexao()
            ' The connection is opened before the check because _acessoPermitido loads the user
            ' through Contexto with this same BancoDeDados.
            If Me._acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            rstMFDIdentidadeECF = iMFDIdentidadeECFDAL._consultar(Me.BDados, IDNumSerie)
            ' Each row becomes a new BO bound to this BancoDeDados. A null Marca becomes
            ' String.Empty and a null No_CheckSum becomes 0, so callers never see DBNull.
            While rstMFDIdentidadeECF.Read
                Dim mMFDIdentidadeECF As New MFDIdentidadeECFBO(Me.BDados)
                With mMFDIdentidadeECF
                    ' Se o vautro não for nulo, seta o objeto
                    If Not rstMFDIdentidadeECF("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = rstMFDIdentidadeECF("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If Not rstMFDIdentidadeECF("IDNumSerie") Is DBNull.Value Then .IDNumSerie = rstMFDIdentidadeECF("IDNumSerie") Else .IDNumSerie = String.Empty
                    If Not rstMFDIdentidadeECF("Marca") Is DBNull.Value Then .Marca = rstMFDIdentidadeECF("Marca") Else .Marca = String.Empty
                    If Not rstMFDIdentidadeECF("Modelo") Is DBNull.Value Then .Modelo = rstMFDIdentidadeECF("Modelo") Else .Modelo = String.Empty
                    If Not rstMFDIdentidadeECF("Tipo") Is DBNull.Value Then .Tipo = rstMFDIdentidadeECF("Tipo") Else .Tipo = String.Empty
                    If Not rstMFDIdentidadeECF("No_CheckSum") Is DBNull.Value Then .NoCheckSum = rstMFDIdentidadeECF("No_CheckSum") Else .NoCheckSum = 0

                End With
                ListaMFDIdentidadeECFBO.Add(mMFDIdentidadeECF)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection opened above is always closed
            ' before the method returns or rethrows.
            Me.BDados.FecharConexao()
            If Not rstMFDIdentidadeECF Is Nothing Then rstMFDIdentidadeECF.Close()
        End Try

        Return ListaMFDIdentidadeECFBO
    End Function
    ''' <summary>
    ''' Looks up one record by serial number and returns Nothing when no row matches, so callers
    ''' must test the result.
    ''' </summary>
    Public Function Obter(ByRef IDNumSerie As String) As MFDIdentidadeECFBO

        ' Rejects an empty key before any connection is opened or any permission is checked.
        If IDNumSerie = String.Empty Then Throw New Exception("Erro na consulta da MFDIdentidadeECF, não foi informado o código para pesquisa")

        Dim iMFDIdentidadeECFDAL As IMFDIdentidadeECFDAL = FabricaDeDados.FabricarMFDIdentidadeECFDAL

        Dim rstMFDIdentidadeECF As DbDataReader = Nothing
        Dim mMFDIdentidadeECF As MFDIdentidadeECFBO = Nothing

        Try

            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            rstMFDIdentidadeECF = iMFDIdentidadeECFDAL._obter(Me.BDados, IDNumSerie)
            ' Only the first row is read; any further rows returned by the data layer are ignored.
            If rstMFDIdentidadeECF.Read Then
                mMFDIdentidadeECF = New MFDIdentidadeECFBO(Me.BDados)
                With mMFDIdentidadeECF
                    ' Se o vautro não for nulo, seta o objeto
                    If Not rstMFDIdentidadeECF("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = rstMFDIdentidadeECF("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If Not rstMFDIdentidadeECF("IDNumSerie") Is DBNull.Value Then .IDNumSerie = rstMFDIdentidadeECF("IDNumSerie") Else .IDNumSerie = String.Empty
                    If Not rstMFDIdentidadeECF("Marca") Is DBNull.Value Then .Marca = rstMFDIdentidadeECF("Marca") Else .Marca = String.Empty
                    If Not rstMFDIdentidadeECF("Modelo") Is DBNull.Value Then .Modelo = rstMFDIdentidadeECF("Modelo") Else .Modelo = String.Empty
                    If Not rstMFDIdentidadeECF("Tipo") Is DBNull.Value Then .Tipo = rstMFDIdentidadeECF("Tipo") Else .Tipo = String.Empty
                    If Not rstMFDIdentidadeECF("No_CheckSum") Is DBNull.Value Then .NoCheckSum = rstMFDIdentidadeECF("No_CheckSum") Else .NoCheckSum = 0

                End With
            End If

        Catch ex As Exception

            Throw ex

        Finally
            Me.BDados.FecharConexao()
            If Not rstMFDIdentidadeECF Is Nothing Then rstMFDIdentidadeECF.Close()
        End Try

        Return mMFDIdentidadeECF

    End Function
    ' -------------------------------------------------------------------------------------------------------------------------------------
    ' -- Esse Metodo é soh para ser usado dentro da Prorpia BPO, onde uma determinada BPO usa outra BPO
    ' -------------------------------------------------------------------------------------------------------------------------------------
    Friend Function _consultar(Optional ByVal IDNumSerie As String = "") As Generic.List(Of MFDIdentidadeECFBO)

        ' Same mapping as Consultar, but it never opens or closes the connection, so another BP
        ' can run it on a connection it has already opened. The caller must open the connection
        ' first and close it afterwards; only the reader is closed here.
        Dim iMFDIdentidadeECFDAL As IMFDIdentidadeECFDAL = FabricaDeDados.FabricarMFDIdentidadeECFDAL
        Dim rstMFDIdentidadeECF As DbDataReader = Nothing

        Dim ListaMFDIdentidadeECFBO As New Generic.List(Of MFDIdentidadeECFBO)

        Try
            If Me._acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            rstMFDIdentidadeECF = iMFDIdentidadeECFDAL._consultar(Me.BDados, IDNumSerie)
            While rstMFDIdentidadeECF.Read
                Dim mMFDIdentidadeECF As New MFDIdentidadeECFBO(Me.BDados)
                With mMFDIdentidadeECF
                    ' Se o vautro não for nulo, seta o objeto
                    If Not rstMFDIdentidadeECF("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = rstMFDIdentidadeECF("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If Not rstMFDIdentidadeECF("IDNumSerie") Is DBNull.Value Then .IDNumSerie = rstMFDIdentidadeECF("IDNumSerie") Else .IDNumSerie = String.Empty
                    If Not rstMFDIdentidadeECF("Marca") Is DBNull.Value Then .Marca = rstMFDIdentidadeECF("Marca") Else .Marca = String.Empty
                    If Not rstMFDIdentidadeECF("Modelo") Is DBNull.Value Then .Modelo = rstMFDIdentidadeECF("Modelo") Else .Modelo = String.Empty
                    If Not rstMFDIdentidadeECF("Tipo") Is DBNull.Value Then .Tipo = rstMFDIdentidadeECF("Tipo") Else .Tipo = String.Empty
                    If Not rstMFDIdentidadeECF("No_CheckSum") Is DBNull.Value Then .NoCheckSum = rstMFDIdentidadeECF("No_CheckSum") Else .NoCheckSum = 0

                End With
                ListaMFDIdentidadeECFBO.Add(mMFDIdentidadeECF)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            If Not rstMFDIdentidadeECF Is Nothing Then rstMFDIdentidadeECF.Close()
        End Try

        Return ListaMFDIdentidadeECFBO

    End Function
    ''' <summary>
    ''' Friend counterpart of Obter: same empty-key check and first-row mapping, but it leaves the
    ''' connection as it was found, so the caller must have opened it.
    ''' </summary>
    Friend Function _obter(ByRef IDNumSerie As String) As MFDIdentidadeECFBO

        If IDNumSerie = String.Empty Then Throw New Exception("Erro na consulta da MFDIdentidadeECF, não foi informado o código para pesquisa")

        Dim iMFDIdentidadeECFDAL As IMFDIdentidadeECFDAL = FabricaDeDados.FabricarMFDIdentidadeECFDAL

        Dim rstMFDIdentidadeECF As DbDataReader = Nothing
        Dim mMFDIdentidadeECF As MFDIdentidadeECFBO = Nothing

        Try

            If Me._acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            rstMFDIdentidadeECF = iMFDIdentidadeECFDAL._obter(Me.BDados, IDNumSerie)
            If rstMFDIdentidadeECF.Read Then
                mMFDIdentidadeECF = New MFDIdentidadeECFBO(Me.BDados)
                With mMFDIdentidadeECF
                    ' Se o vautro não for nulo, seta o objeto
                    If Not rstMFDIdentidadeECF("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = rstMFDIdentidadeECF("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If Not rstMFDIdentidadeECF("IDNumSerie") Is DBNull.Value Then .IDNumSerie = rstMFDIdentidadeECF("IDNumSerie") Else .IDNumSerie = String.Empty
                    If Not rstMFDIdentidadeECF("Marca") Is DBNull.Value Then .Marca = rstMFDIdentidadeECF("Marca") Else .Marca = String.Empty
                    If Not rstMFDIdentidadeECF("Modelo") Is DBNull.Value Then .Modelo = rstMFDIdentidadeECF("Modelo") Else .Modelo = String.Empty
                    If Not rstMFDIdentidadeECF("Tipo") Is DBNull.Value Then .Tipo = rstMFDIdentidadeECF("Tipo") Else .Tipo = String.Empty
                    If Not rstMFDIdentidadeECF("No_CheckSum") Is DBNull.Value Then .NoCheckSum = rstMFDIdentidadeECF("No_CheckSum") Else .NoCheckSum = 0

                End With
            End If

        Catch ex As Exception

            Throw ex

        Finally
            If Not rstMFDIdentidadeECF Is Nothing Then rstMFDIdentidadeECF.Close()
        End Try

        Return mMFDIdentidadeECF

    End Function
    ''' <summary>
    ''' Saves a batch in one transaction scope. RequiresNew keeps the scope apart from any
    ''' transaction the caller already has running.
    ''' </summary>
    Public Sub Salvar(ByRef MFDIdentidadeECFBO As Generic.List(Of MFDIdentidadeECFBO))

        Try
            Me.BDados.AbrirConexao()
            ' Saving is checked against the "Alterar" operation name, not a separate one.
            If Me._acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            ' The connection is closed here and reopened inside the scope, so the writes use a
            ' connection opened while the new scope is the ambient transaction.
            Me.BDados.FecharConexao()
            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each mMFDIdentidadeECF As MFDIdentidadeECFBO In MFDIdentidadeECFBO
                    ' Items whose FoiAtualizado is False are skipped, so an unchanged list does no
                    ' writes but still completes the scope.
                    If mMFDIdentidadeECF.FoiAtualizado Then
                        mMFDIdentidadeECF.DefinirBDados(Me.BDados)
                        mMFDIdentidadeECF._salvar()
                    End If
                Next
                ' Reached only when every _salvar call returned without throwing; an exception
                ' leaves the Using block without Complete, so the scope does not commit.
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try


    End Sub
    ''' <summary>
    ''' Single-record save: unlike the list overload, it does not check FoiAtualizado and always
    ''' calls _salvar.
    ''' </summary>
    Public Sub Salvar(ByRef MFDIdentidadeECFBO As MFDIdentidadeECFBO)
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            Me.BDados.FecharConexao()
            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                MFDIdentidadeECFBO.DefinirBDados(Me.BDados)
                MFDIdentidadeECFBO._salvar()
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Creates an empty BO bound to this BancoDeDados after an "Alterar" check. The Finally closes
    ''' the connection before the caller gets the BO, so the BO must have the connection reopened,
    ''' for example by Salvar, before it touches the database.
    ''' </summary>
    Public Function Novo() As MFDIdentidadeECFBO
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Dim mMFDIdentidadeECF As New MFDIdentidadeECFBO(Me.BDados)
            Return mMFDIdentidadeECF
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Returns the Integer produced by the BO's _incluir. It runs without a TransactionScope, on
    ''' the connection opened here.
    ''' </summary>
    Public Function Incluir(ByRef MFDIdentidadeECF As MFDIdentidadeECFBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Incluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            MFDIdentidadeECF.DefinirBDados(Me.BDados)
            Return MFDIdentidadeECF._incluir
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Same flow as Incluir, but with the "Alterar" check and the BO's _alterar; no transaction
    ''' scope is created.
    ''' </summary>
    Public Sub Alterar(ByRef MFDIdentidadeECF As MFDIdentidadeECFBO)
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            MFDIdentidadeECF.DefinirBDados(Me.BDados)
            MFDIdentidadeECF._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Every item in the list is deleted, with no FoiAtualizado filter, inside one RequiresNew
    ''' scope; a failure on any item leaves the Using block before Complete.
    ''' </summary>
    Public Sub Excluir(ByRef MFDIdentidadeECFBO As Generic.List(Of MFDIdentidadeECFBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            Me.BDados.FecharConexao()
            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each mMFDIdentidadeECF As MFDIdentidadeECFBO In MFDIdentidadeECFBO
                    mMFDIdentidadeECF.DefinirBDados(Me.BDados)
                    mMFDIdentidadeECF._excluir()
                Next
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-record delete, with the same permission check, connection reopen and transaction
    ''' scope as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef MFDIdentidadeECFBO As MFDIdentidadeECFBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            Me.BDados.FecharConexao()
            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                MFDIdentidadeECFBO.DefinirBDados(Me.BDados)
                MFDIdentidadeECFBO._excluir()
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
#End Region
#Region "Métodos Privados"
    ''' <summary>
    ''' For the five names listed below this returns True; any other name throws instead of
    ''' returning False. The lookup through Contexto still runs first, so a failure there surfaces
    ''' as an exception from every public method.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim seguro As Boolean = False
        Dim user As UsuarioBO = Contexto._obterUsuario(usuarioVO, Me.BDados)
        Select Case dsMetodo
            Case "Consultar"
                seguro = True
            Case "Incluir"
                seguro = True
            Case "Alterar"
                seguro = True
            Case "Excluir"
                seguro = True
            Case "Imprimir"
                seguro = True
            ' A mistyped operation name in a caller ends up here as an ErroGenericoException that
            ' includes the name.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select

        Return seguro
    End Function
    ''' <summary>
    ''' Passes the BO straight to its own _incluir without a permission check or any connection
    ''' handling, so the calling BP must open and close the connection.
    ''' </summary>
    Friend Sub _incluir(ByRef MFDIdentidadeECFBO As MFDIdentidadeECFBO)
        MFDIdentidadeECFBO._incluir()
    End Sub

    ''' <summary>
    ''' Hands only this class's BancoDeDados to the data layer's _excluir, with no record or key,
    ''' and does not open or close the connection.
    ''' </summary>
    Friend Sub _excluir()

        Dim iMFDIdentidadeECFDAL As IMFDIdentidadeECFDAL = FabricaDeDados.FabricarMFDIdentidadeECFDAL
        iMFDIdentidadeECFDAL._excluir(Me.BDados)

    End Sub
#End Region
#Region "Metodos Internos"
#End Region
End Class
