' Wraps a BancoDeDados and a UsuarioVO to read, create, change and delete UnidadeBO records
' through the IUnidadeDAL built by FabricaDeDados. Each public method opens the connection, passes
' the check in _acessoPermitido, does its work and closes the connection in Finally. The Friend
' _consultar and _obter do the same reads without opening or closing, for callers that already
' hold the connection open. Reads copy each reader row into a new UnidadeBO bound to the same
' BDados, replacing database nulls with defaults. Batch saves and deletes run inside a new
' TransactionScope, and each item is rebound with DefinirBDados before its own _salvar or _excluir
' runs.
Imports BriviLio.Valor.Comum

Imports System.Transactions
Imports System.Data.Common

Public Class UnidadeBP

    ''' <summary>
    ''' Connection wrapper shared by this class and by every UnidadeBO it creates or binds; a
    ''' constructor sets it, and the other members only read it.
    ''' </summary>
    Private _BDados As BancoDeDados

#Region " Construtores "

    ''' <summary>
    ''' Always throws ContrutorBPSemModuloException, so an instance can only be built with a module
    ''' and a user.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe UnidadeBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Creates a BancoDeDados for the given module, always with an empty second argument, and each
    ''' listed case passes its own module value through unchanged. A module value not named in the
    ''' Select Case leaves _BDados as Nothing.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.PDV
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PDV, "")
            Case Enumerador.ModuloSistema.ECF
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ECF, "")
            Case Enumerador.ModuloSistema.Sefaz
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Sefaz, "")
            Case Enumerador.ModuloSistema.Grafico
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Grafico, "")
            Case Enumerador.ModuloSistema.Controlador
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Controlador, "")
            Case Enumerador.ModuloSistema.NFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFe, "")
            Case Enumerador.ModuloSistema.CTe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CTe, "")
            Case Enumerador.ModuloSistema.Cidade
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Cidade, "")
            Case Enumerador.ModuloSistema.BackOffice
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.BackOffice, "")
            Case Enumerador.ModuloSistema.WebServicePDV
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.WebServicePDV, "")
            Case Enumerador.ModuloSistema.WebServiceModuloFiscal
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.WebServiceModuloFiscal, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already owns instead of creating one, so this instance
    ''' works on the caller's connection. It pairs with the Friend _consultar and _obter, which
    ''' never open or close that connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
#End Region

    ''' <summary>
    ''' Returns the same instance held in _BDados, so callers share this class's connection state,
    ''' including whether it is open.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' User passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property


    Public Event AndamentoUnidade(ByVal DsAndamento As String)

#Region " Consultar "

    ''' <summary>
    ''' Opens the connection, checks "Consultar" access and returns one UnidadeBO per reader row,
    ''' passing the filter values unchanged to the DAL. A query with no rows gives an empty list,
    ''' not Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdUnidade As String = "", Optional ByVal DsUnidadeMedida As String = "") As List(Of UnidadeBO)

        Dim Dao As IUnidadeDAL = FabricaDeDados.FabricarUnidadeDAL
        Dim rs As DbDataReader = Nothing

        Dim ListaUnidadeBO As New List(Of UnidadeBO)

        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            rs = Dao._consultar(BDados, CdUnidade, DsUnidadeMedida)

            ' Null columns become defaults instead of failing the casts. For a row with Cd_Unidade
            ' "UN", Ds_UnidadeMedida null, Ic_Sincronizado null and No_CheckSum 42, the object
            ' gets "UN", "", False and 42.
            Do While rs.Read()
                ' Each object is bound to this instance's BDados so it can later save or delete
                ' itself through the same connection.
                Dim UnidadeBO As New UnidadeBO(BDados)

                With UnidadeBO
                    If (rs("Cd_Unidade") IsNot DBNull.Value) Then
                        .CdUnidade = CType(rs("Cd_Unidade"), String)
                    Else
                        .CdUnidade = String.Empty
                    End If

                    If (rs("Ds_UnidadeMedida") IsNot DBNull.Value) Then
                        .DsUnidadeMedida = CType(rs("Ds_UnidadeMedida"), String)
                    Else
                        .DsUnidadeMedida = String.Empty
                    End If

                    If (rs("Ic_Sincronizado") IsNot DBNull.Value) Then
                        .IcSincronizado = CType(rs("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If (rs("No_CheckSum") IsNot DBNull.Value) Then
                        .NoCheckSum = CType(rs("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ListaUnidadeBO.Add(UnidadeBO)

            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure alike, so the connection is closed and the reader
            ' released even when the permission check or a cast throws.
            BDados.FecharConexao()
            If rs IsNot Nothing Then
                rs.Close()
            End If
        End Try

        Return ListaUnidadeBO
    End Function

    ''' <summary>
    ''' An empty code is rejected before any database work. Only the first row is read, and when no
    ''' row matches the result is Nothing.
    ''' </summary>
    Public Function Obter(ByRef CdUnidade As String) As UnidadeBO

        If CdUnidade = String.Empty Then
            Throw New Exception("Erro na consulta da Unidade, não foi informado o código para pesquisa")
        End If

        Dim Dao As IUnidadeDAL = FabricaDeDados.FabricarUnidadeDAL
        Dim rs As DbDataReader
        Dim UnidadeBO As UnidadeBO = Nothing

        Try

            BDados.AbrirConexao()

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            rs = Dao._obter(BDados, CdUnidade)

            If rs.Read() Then
                UnidadeBO = New UnidadeBO(BDados)
                With UnidadeBO

                    If (rs("Cd_Unidade") IsNot DBNull.Value) Then
                        .CdUnidade = CType(rs("Cd_Unidade"), String)
                    Else
                        .CdUnidade = String.Empty
                    End If

                    If (rs("Ds_UnidadeMedida") IsNot DBNull.Value) Then
                        .DsUnidadeMedida = CType(rs("Ds_UnidadeMedida"), String)
                    Else
                        .DsUnidadeMedida = String.Empty
                    End If

                    If (rs("Ic_Sincronizado") IsNot DBNull.Value) Then
                        .IcSincronizado = CType(rs("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If (rs("No_CheckSum") IsNot DBNull.Value) Then
                        .NoCheckSum = CType(rs("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If rs IsNot Nothing Then
                rs.Close()
            End If
        End Try

        Return UnidadeBO
    End Function

    ''' <summary>
    ''' Same read as Consultar but without AbrirConexao or FecharConexao. The caller must have
    ''' BDados open already, and it stays open afterwards, so this can run inside the caller's own
    ''' connection or transaction. Only the reader is closed in Finally.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdUnidade As String = "", Optional ByVal DsUnidadeMedida As String = "") As List(Of UnidadeBO)

        Dim Dao As IUnidadeDAL = FabricaDeDados.FabricarUnidadeDAL
        Dim rs As DbDataReader = Nothing

        Dim ListaUnidadeBO As New List(Of UnidadeBO)

        Try

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            rs = Dao._consultar(BDados, CdUnidade, DsUnidadeMedida)

            Do While rs.Read()
                Dim UnidadeBO As New UnidadeBO(BDados)

                With UnidadeBO
                    If (rs("Cd_Unidade") IsNot DBNull.Value) Then
                        .CdUnidade = CType(rs("Cd_Unidade"), String)
                    Else
                        .CdUnidade = String.Empty
                    End If

                    If (rs("Ds_UnidadeMedida") IsNot DBNull.Value) Then
                        .DsUnidadeMedida = CType(rs("Ds_UnidadeMedida"), String)
                    Else
                        .DsUnidadeMedida = String.Empty
                    End If

                    If (rs("Ic_Sincronizado") IsNot DBNull.Value) Then
                        .IcSincronizado = CType(rs("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If (rs("No_CheckSum") IsNot DBNull.Value) Then
                        .NoCheckSum = CType(rs("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ListaUnidadeBO.Add(UnidadeBO)

            Loop

        Catch ex As Exception
            Throw ex
        Finally
            If rs IsNot Nothing Then
                rs.Close()
            End If
        End Try

        Return ListaUnidadeBO
    End Function

    ''' <summary>
    ''' Friend counterpart of Obter, with the same empty-code rule and the same Nothing result when
    ''' no row matches. The connection must already be open, and it is left open.
    ''' </summary>
    Friend Function _obter(ByRef CdUnidade As String) As UnidadeBO

        If CdUnidade = String.Empty Then
            Throw New Exception("Erro na consulta da Unidade, não foi informado o código para pesquisa")
        End If

        Dim Dao As IUnidadeDAL = FabricaDeDados.FabricarUnidadeDAL
        Dim rs As DbDataReader
        Dim UnidadeBO As UnidadeBO = Nothing

        Try

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            rs = Dao._obter(BDados, CdUnidade)

            If rs.Read() Then
                UnidadeBO = New UnidadeBO(BDados)
                With UnidadeBO

                    If (rs("Cd_Unidade") IsNot DBNull.Value) Then
                        .CdUnidade = CType(rs("Cd_Unidade"), String)
                    Else
                        .CdUnidade = String.Empty
                    End If

                    If (rs("Ds_UnidadeMedida") IsNot DBNull.Value) Then
                        .DsUnidadeMedida = CType(rs("Ds_UnidadeMedida"), String)
                    Else
                        .DsUnidadeMedida = String.Empty
                    End If

                    If (rs("Ic_Sincronizado") IsNot DBNull.Value) Then
                        .IcSincronizado = CType(rs("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If (rs("No_CheckSum") IsNot DBNull.Value) Then
                        .NoCheckSum = CType(rs("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If rs IsNot Nothing Then
                rs.Close()
            End If
        End Try

        Return UnidadeBO
    End Function
#End Region

#Region " Salvar "

    ''' <summary>
    ''' Saves only the items whose FoiAtualizado returns True, all inside one new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef UnidadeBO As List(Of UnidadeBO))

        Try

            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The permission check runs on its own connection, which is closed here. The
            ' connection used for saving is then reopened inside the TransactionScope below, while
            ' that ambient transaction is active.
            BDados.FecharConexao()

            ' RequiresNew starts a transaction independent of any transaction the caller may
            ' already have.
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each Unidade As UnidadeBO In UnidadeBO

                    If Unidade.FoiAtualizado() Then
                        ' Rebinds each item to this instance's BDados, so items loaded elsewhere
                        ' save through the connection opened inside the scope.
                        Unidade.DefinirBDados(BDados)

                        Unidade._salvar()
                    End If
                Next

                ' Reached only when every item saved without an exception. Otherwise the scope is
                ' disposed uncompleted and the transaction is aborted.
                Transacao.Complete()

            End Using


        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Single-item form of the list Salvar, with the same permission check and transaction
    ''' handling. The item is saved without consulting FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef UnidadeBO As UnidadeBO)

        Try

            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                UnidadeBO.DefinirBDados(BDados)

                UnidadeBO._salvar()


                Transacao.Complete()

            End Using


        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

#Region " Sobrecarrga de Métodos de Gerenciamento "

    ''' <summary>
    ''' Checks "Alterar" access (not "Incluir") and returns a new UnidadeBO bound to BDados. Finally
    ''' closes the connection after the object is created and the return value is fixed.
    ''' </summary>
    Public Function Novo() As UnidadeBO
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New UnidadeBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts through the item's own _incluir and returns its Integer result. Unlike Salvar, no
    ''' TransactionScope is created here.
    ''' </summary>
    Public Function Incluir(ByRef Unidade As UnidadeBO) As Integer
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            Unidade.DefinirBDados(BDados)

            Return Unidade._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Binds the item to BDados and applies its changes through _alterar. No transaction scope is
    ''' used, and nothing is returned.
    ''' </summary>
    Public Sub Alterar(ByRef Unidade As UnidadeBO)
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Unidade.DefinirBDados(BDados)

            Unidade._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


#End Region

#Region " Exclusao "

    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, inside one new transaction. An
    ''' exception on any item leaves none of the deletions committed.
    ''' </summary>
    Public Sub Excluir(ByRef UnidadeBO As List(Of UnidadeBO), Optional ByVal IcSincronizando As Boolean = False)


        Try

            BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Closed so that the connection used for deleting is reopened inside the scope, as in
            ' Salvar.
            BDados.FecharConexao()

            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each Unidade As UnidadeBO In UnidadeBO

                    Unidade.DefinirBDados(BDados)

                    Unidade._excluir()
                Next

                Transacao.Complete()

            End Using


        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-item form of the list Excluir, with the same permission and transaction steps.
    ''' </summary>
    Public Sub Excluir(ByRef UnidadeBO As UnidadeBO, Optional ByVal IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                UnidadeBO.DefinirBDados(BDados)

                UnidadeBO._excluir()

                Transacao.Complete()

            End Using


        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

#End Region


#Region "Acesso"

    ''' <summary>
    ''' Returns True for the exact names "Consultar", "Incluir", "Alterar", "Excluir" and
    ''' "Impremir", and throws ErroGenericoException for any other string, so callers must pass one
    ''' of these literally. Contexto._obterUsuario runs before the name is checked, so a failure
    ''' there throws first.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim IcPermitido As Boolean = False

        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                IcPermitido = True

            Case "Incluir"
                IcPermitido = True

            Case "Alterar"
                IcPermitido = True

            Case "Excluir"
                IcPermitido = True

            Case "Impremir"
                IcPermitido = True

            Case Else
                ' The message carries the rejected name. For example, passing "Listar" produces "O
                ' usuário não tem permissão para modulo  : Listar procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select
        Return IcPermitido
    End Function
#End Region

End Class
