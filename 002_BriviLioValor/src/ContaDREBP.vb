' Runs the DRE-account business rules between callers and ContaDREBO objects, all through the one
' BancoDeDados held in _BDados. Every public or Friend operation first calls _acessoPermitido.
' Reads then pull rows from the IContaDREDAL made by FabricaDeDados and map them into ContaDREBO
' instances bound to BDados. Writes bind each BO to BDados with DefinirBDados and let the BO run
' its own _salvar, _incluir, _alterar or _excluir. Public methods open and close the connection
' themselves, while the underscore Friend methods expect the caller to have it open already. Batch
' saves and deletes close the connection and reopen it inside a new TransactionScope, so the whole
' batch commits or rolls back together.
Imports System.Transactions
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Constantes
Imports BriviLio.Valor.Comum.Enumerador

Public Class ContaDREBP


    Private _BDados As BancoDeDados
    Private _usuarioVO As Comum.UsuarioVO

    Public Sub New()
        ' Calling with no arguments always throws, so every instance must be built with a
        ' ModuloSistema or with an existing BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ContaDREBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' The UsuarioVO kept here is later passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)

        ' Each listed module gets a BancoDeDados for that same module, with an empty second
        ' argument. A module value not listed here leaves _BDados as Nothing, and BDados is
        ' dereferenced by every later operation.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Valor
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Valor, "")
            Case Enumerador.ModuloSistema.Academico
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Academico, "")
            Case Enumerador.ModuloSistema.Hoteleiro
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Hoteleiro, "")
            Case Enumerador.ModuloSistema.KSS
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.KSS, "")
            Case Enumerador.ModuloSistema.Vendig
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Vendig, "")
            Case Enumerador.ModuloSistema.GaMax_Academico
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.GaMax_Academico, "")
            Case Enumerador.ModuloSistema.GaMax_Hoteleiro

                _BDados = New BancoDeDados(Enumerador.ModuloSistema.GaMax_Hoteleiro, "")
            Case Enumerador.ModuloSistema.GaMax_Vendig
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.GaMax_Vendig, "")
            Case Enumerador.ModuloSistema.Mobile
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Mobile, "")
            Case Enumerador.ModuloSistema.DropOff
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.DropOff, "")
            Case Enumerador.ModuloSistema.SISGET
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SISGET, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Shares a BancoDeDados the caller already owns, so this instance works on that caller's
    ''' connection. This is what lets the Friend underscore methods run inside a connection someone
    ''' else opened.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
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

    Public Event AndamentoContaDRE(ByVal DsAndamento As String)

#Region "Consultar"


    ''' <summary>
    ''' Both filters default to 0 and go to the DAL unchanged. Each row read becomes one ContaDREBO
    ''' bound to BDados. If no rows come back, the result is an empty list, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional CdContaDRE As Int32 = 0, Optional CdPessoaUsuaria As Int32 = 0) As List(Of ContaDREBO)


        Dim hContaDREDAL As IContaDREDAL = FabricaDeDados.FabricarContaDREDAL
        Dim DBReader As Common.DbDataReader = Nothing
        Dim List As New List(Of ContaDREBO)

        Try

            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through BDados.
            BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            DBReader = hContaDREDAL._consultar(BDados, CdContaDRE, CdPessoaUsuaria)

            While DBReader.Read

                Dim vContaDRE As New ContaDREBO(BDados)
                With vContaDRE


                    ' A DBNull column maps to Nothing. For the Int32 fields that means 0 and for
                    ' IcSincronizado it means False, so a NULL code cannot be told apart from a
                    ' real 0. Ds_ContaDRE maps to String.Empty instead.
                    If Not DBReader("Cd_ContaDRE") Is DBNull.Value Then
                        .CdContaDRE = CType(DBReader("Cd_ContaDRE"), Int32)
                    Else
                        .CdContaDRE = Nothing
                    End If

                    If Not DBReader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CType(DBReader("Cd_PessoaUsuaria"), Int32)
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not DBReader("Cd_SubGrupoContaDRE") Is DBNull.Value Then
                        .CdSubGrupoContaDRE = CType(DBReader("Cd_SubGrupoContaDRE"), Int32)
                    Else
                        .CdSubGrupoContaDRE = Nothing
                    End If

                    If Not DBReader("Ds_ContaDRE") Is DBNull.Value Then
                        .DsContaDRE = CType(DBReader("Ds_ContaDRE"), String)
                    Else
                        .DsContaDRE = String.Empty
                    End If

                    If Not DBReader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(DBReader("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not DBReader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(DBReader("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

                List.Add(vContaDRE)

            End While

        Catch eTotal As System.Exception
            ' The exception is rethrown only so that the Finally block runs. That block closes the
            ' connection and then the reader on both success and failure.
            Throw eTotal
        Finally
            BDados.FecharConexao()
            If Not DBReader Is Nothing Then
                DBReader.Close()
            End If
        End Try

        Return List


    End Function

    ''' <summary>
    ''' Only the first row returned is mapped, and Nothing is returned when the DAL yields no row.
    ''' </summary>
    Public Function Obter(ByRef CdContaDRE As Int32, ByRef CdPessoaUsuaria As Int32) As ContaDREBO

        ' Nothing for Int32 is 0, so this throws only when both codes are 0. For example, Obter(5,
        ' 0) or Obter(0, 7) proceeds, while Obter(0, 0) throws before any connection is opened.
        If CdContaDRE = Nothing And CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da ContaDRE, não foi informado o código para pesquisa")
        End If


        Dim hContaDREDAL As IContaDREDAL = FabricaDeDados.FabricarContaDREDAL
        Dim DBReader As Common.DbDataReader = Nothing
        Dim vObj As ContaDREBO = Nothing

        Try

            BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DBReader = hContaDREDAL._obter(BDados, CdContaDRE, CdPessoaUsuaria)
            If DBReader.Read Then


                Dim vContaDRE As New ContaDREBO(BDados)
                With vContaDRE

                    If Not DBReader("Cd_ContaDRE") Is DBNull.Value Then
                        .CdContaDRE = CType(DBReader("Cd_ContaDRE"), Int32)
                    Else
                        .CdContaDRE = Nothing
                    End If

                    If Not DBReader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CType(DBReader("Cd_PessoaUsuaria"), Int32)
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not DBReader("Cd_SubGrupoContaDRE") Is DBNull.Value Then
                        .CdSubGrupoContaDRE = CType(DBReader("Cd_SubGrupoContaDRE"), Int32)
                    Else
                        .CdSubGrupoContaDRE = Nothing
                    End If

                    If Not DBReader("Ds_ContaDRE") Is DBNull.Value Then
                        .DsContaDRE = CType(DBReader("Ds_ContaDRE"), String)
                    Else
                        .DsContaDRE = String.Empty
                    End If

                    If Not DBReader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(DBReader("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not DBReader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(DBReader("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

                vObj = vContaDRE

            End If

        Catch eTotal As System.Exception
            Throw eTotal
        Finally
            BDados.FecharConexao()
            If Not DBReader Is Nothing Then
                DBReader.Close()
            End If
        End Try

        Return vObj

    End Function

#End Region

#Region "_Consultar"

    ''' <summary>
    ''' Same mapping as Consultar, but it never opens or closes BDados. The caller must already hold
    ''' an open connection, usually through the Friend constructor. Only the reader is closed on
    ''' exit.
    ''' </summary>
    Friend Function _consultar(Optional CdContaDRE As Int32 = 0, Optional CdPessoaUsuaria As Int32 = 0) As List(Of ContaDREBO)


        Dim hContaDREDAL As IContaDREDAL = FabricaDeDados.FabricarContaDREDAL
        Dim DBReader As Common.DbDataReader = Nothing
        Dim List As New List(Of ContaDREBO)

        Try
            ' The permission check also runs on the caller's connection here, because
            ' _acessoPermitido reads the user through BDados.
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            ' The parentheses turn BDados into a plain expression argument. Even if the DAL
            ' parameter is ByRef, nothing can be written back into the property.
            DBReader = hContaDREDAL._consultar((BDados), CdContaDRE, CdPessoaUsuaria)

            While DBReader.Read

                Dim vContaDRE As New ContaDREBO(BDados)
                With vContaDRE


                    If Not DBReader("Cd_ContaDRE") Is DBNull.Value Then
                        .CdContaDRE = CType(DBReader("Cd_ContaDRE"), Int32)
                    Else
                        .CdContaDRE = Nothing
                    End If

                    If Not DBReader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CType(DBReader("Cd_PessoaUsuaria"), Int32)
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not DBReader("Cd_SubGrupoContaDRE") Is DBNull.Value Then
                        .CdSubGrupoContaDRE = CType(DBReader("Cd_SubGrupoContaDRE"), Int32)
                    Else
                        .CdSubGrupoContaDRE = Nothing
                    End If

                    If Not DBReader("Ds_ContaDRE") Is DBNull.Value Then
                        .DsContaDRE = CType(DBReader("Ds_ContaDRE"), String)
                    Else
                        .DsContaDRE = String.Empty
                    End If

                    If Not DBReader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(DBReader("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not DBReader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(DBReader("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

                List.Add(vContaDRE)

            End While

        Catch eTotal As System.Exception
            Throw eTotal
        Finally
            If Not DBReader Is Nothing Then
                DBReader.Close()
            End If
        End Try

        Return List


    End Function

    ''' <summary>
    ''' Same rule as Obter: it throws only when both codes are 0. The connection is left in whatever
    ''' state the caller had it, and only the reader is closed here.
    ''' </summary>
    Friend Function _obter(ByRef CdContaDRE As Int32, ByRef CdPessoaUsuaria As Int32) As ContaDREBO

        If CdContaDRE = Nothing And CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da ContaDRE, não foi informado o código para pesquisa")
        End If


        Dim hContaDREDAL As IContaDREDAL = FabricaDeDados.FabricarContaDREDAL
        Dim DBReader As Common.DbDataReader = Nothing
        Dim vObj As ContaDREBO = Nothing

        Try

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The DAL result is read once; a second matching row would be ignored.
            DBReader = hContaDREDAL._obter((BDados), CdContaDRE, CdPessoaUsuaria)
            If DBReader.Read Then


                Dim vContaDRE As New ContaDREBO(BDados)
                With vContaDRE

                    If Not DBReader("Cd_ContaDRE") Is DBNull.Value Then
                        .CdContaDRE = CType(DBReader("Cd_ContaDRE"), Int32)
                    Else
                        .CdContaDRE = Nothing
                    End If

                    If Not DBReader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CType(DBReader("Cd_PessoaUsuaria"), Int32)
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not DBReader("Cd_SubGrupoContaDRE") Is DBNull.Value Then
                        .CdSubGrupoContaDRE = CType(DBReader("Cd_SubGrupoContaDRE"), Int32)
                    Else
                        .CdSubGrupoContaDRE = Nothing
                    End If

                    If Not DBReader("Ds_ContaDRE") Is DBNull.Value Then
                        .DsContaDRE = CType(DBReader("Ds_ContaDRE"), String)
                    Else
                        .DsContaDRE = String.Empty
                    End If

                    If Not DBReader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(DBReader("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not DBReader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(DBReader("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

                vObj = vContaDRE

            End If

        Catch eTotal As System.Exception
            Throw eTotal
        Finally
            If Not DBReader Is Nothing Then
                DBReader.Close()
            End If
        End Try

        Return vObj

    End Function

#End Region

#Region "Salvar"

    ''' <summary>
    ''' The permission check runs on its own short connection, which is closed before the scope
    ''' starts. The connection is then reopened inside the RequiresNew scope, so the saves run in a
    ''' fresh transaction apart from any the caller has open.
    ''' </summary>
    Public Sub Salvar(ByRef ContaDREBO As List(Of ContaDREBO))
        Try

            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If


            BDados.FecharConexao()
            Using dbTransaction As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ' Only objects whose FoiAtualizado is True are saved; the others are skipped. An
                ' empty list just completes an empty transaction.
                For Each vObj As ContaDREBO In ContaDREBO

                    If vObj.FoiAtualizado Then
                        ' Each BO is pointed at this instance's connection before saving, so all
                        ' saves share the connection opened inside the scope.
                        vObj.DefinirBDados(BDados)

                        vObj._salvar()
                    End If

                Next

                ' Complete is reached only after every object has saved. An exception from any
                ' _salvar skips it, and disposing the scope then rolls back every earlier save in
                ' the batch.
                dbTransaction.Complete()
            End Using

        Catch e As System.Exception
            Throw e
        Finally
            ' This runs after the scope is disposed, so the connection is closed whether the batch
            ' committed or rolled back.
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the list overload, this one does not check FoiAtualizado; the object is always passed
    ''' to _salvar inside its own RequiresNew scope.
    ''' </summary>
    Public Sub Salvar(ByRef ContaDREBO As ContaDREBO)
        Try

            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()
            Using dbTransaction As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()


                ContaDREBO.DefinirBDados(BDados)

                ContaDREBO._salvar()

                dbTransaction.Complete()
            End Using

        Catch e As System.Exception
            Throw e
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

#End Region

#Region "Novo"

    ''' <summary>
    ''' The connection is opened only for the permission check and is closed before the caller gets
    ''' the object. The returned BO holds BDados but will find it closed until another operation
    ''' reopens it.
    ''' </summary>
    Public Function Novo() As ContaDREBO

        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If



            ' Returning from inside Try still runs Finally, so FecharConexao happens after the
            ' object is created.
            Return New ContaDREBO(BDados)

        Catch e As System.Exception
            Throw e
        Finally
            BDados.FecharConexao()
        End Try
    End Function

#End Region

#Region "Incluir"

    ''' <summary>
    ''' No TransactionScope is used here. The insert runs on the plain connection, and the Int32
    ''' result is whatever ContaDREBO._incluir returns.
    ''' </summary>
    Public Function Incluir(ByRef ContaDRE As ContaDREBO) As Int32

        Try

            BDados.AbrirConexao()

            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If


            ContaDRE.DefinirBDados(BDados)

            ' The Finally block runs after _incluir returns its value, so the connection stays
            ' open for the whole insert.
            Return ContaDRE._incluir()

        Catch e As System.Exception
            Throw e
        Finally
            BDados.FecharConexao()
        End Try

    End Function

#End Region

#Region "Alterar"

    ''' <summary>
    ''' Like Incluir, this runs _alterar on the plain open connection with no surrounding
    ''' TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef ContaDRE As ContaDREBO)
        Try

            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If


            ContaDRE.DefinirBDados(BDados)

            ContaDRE._alterar()

        Catch e As System.Exception
            Throw e
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

#End Region

#Region "Excluir"

    ''' <summary>
    ''' Every object in the list is deleted, whether or not it was changed. A failure on any item
    ''' leaves the scope uncompleted, so all deletions in the batch are rolled back together.
    ''' </summary>
    Public Sub Excluir(ByRef ContaDREBO As List(Of ContaDREBO), Optional IcSincronizando As Boolean = False)
        Try

            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If


            BDados.FecharConexao()
            ' This uses the same close-then-reopen pattern as Salvar, so the deletes run on a
            ' connection opened inside the new scope.
            Using dbTransaction As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each vObj As ContaDREBO In ContaDREBO

                    vObj.DefinirBDados(BDados)

                    vObj._excluir()

                Next

                dbTransaction.Complete()
            End Using

        Catch e As System.Exception
            Throw e
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a single object inside its own RequiresNew scope. Complete is reached only if
    ''' _excluir returns without throwing.
    ''' </summary>
    Public Sub Excluir(ByRef ContaDREBO As ContaDREBO, Optional IcSincronizando As Boolean = False)
        Try

            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If


            BDados.FecharConexao()
            Using dbTransaction As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ContaDREBO.DefinirBDados(BDados)

                ContaDREBO._excluir()

                dbTransaction.Complete()
            End Using

        Catch e As System.Exception
            Throw e
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Validações"

    ''' <summary>
    ''' Maps an operation name to a permission. Each of the five names in the cases returns True, so
    ''' the callers' "= False" branches are reached only if a case is changed to return False. Any
    ''' other name throws ErroGenericoException rather than returning False. Under the default
    ''' Option Compare Binary the match is exact and case-sensitive: "Consultar" gives True, but
    ''' "consultar" throws.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim acesso As Boolean = False
        ' The user is loaded through BDados, so the connection must be open at this point. Public
        ' callers open it just before this call, while the underscore methods rely on their caller
        ' to have it open.
        Dim vUsuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)



        Select Case dsMetodo

            Case "Consultar"

                acesso = True

            Case "Incluir"

                acesso = True

            Case "Alterar"

                acesso = True

            Case "Excluir"

                acesso = True

            Case "Impremir"

                acesso = True

            Case Else

                ' The message embeds the unmatched dsMetodo text, which helps locate a caller
                ' passing a name that none of the cases list.
                Throw New ErroGenericoException($"O usuário não tem permissão para modulo  : {(dsMetodo + " procure o suporte técnico")}")

        End Select

        Return acesso

    End Function

#End Region


End Class
