' Reads GrupoTributacaoPIS rows through the IGrupoTributacaoPISDAL made by FabricaDeDados and maps
' them into GrupoTributacaoPISBO objects. It also drives saving, inserting, altering and deleting
' by giving each BO this class's BancoDeDados and calling the BO's own persistence methods. Every
' public operation opens the shared BancoDeDados connection, runs _acessoPermitido, and closes the
' connection in a Finally block. The Friend _consultar and _obter never open or close the
' connection, so they must run while a caller already holds it open. The save and delete
' operations run inside a new TransactionScope.
Imports System.Transactions

Public Class GrupoTributacaoPISBP
    ''' <summary>
    ''' Connection wrapper shared by every method and handed to each BO this class creates or
    ''' persists. It stays Nothing if the module constructor gets a module that is not listed in its
    ''' Select Case.
    ''' </summary>
    Dim _BDados As BancoDeDados
    ''' <summary>
    ''' The user that is passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Dim _usuarioVO As Valor.Comum.UsuarioVO
    Public Event AndamentoGrupoTributacaoPIS(ByVal DsAndamento As String)

    Public Sub New()
        ' This always throws, so an instance can only be built from a module or from an existing
        ' BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe GrupoTributacaoPISBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed case builds a BancoDeDados with the same module and an empty second argument. An
    ''' unlisted module leaves _BDados Nothing, so later calls fail when they use BDados.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Valor.Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Valor_Web
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Valor_Web, "")
            Case Comum.Enumerador.ModuloSistema.Valor_Pos
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Valor_Pos, "")
            Case Comum.Enumerador.ModuloSistema.Valor_View
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Valor_View, "")
            Case Comum.Enumerador.ModuloSistema.Valor_Coletor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Valor_Coletor, "")
            Case Comum.Enumerador.ModuloSistema.Valor_Service
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Valor_Service, "")
            Case Comum.Enumerador.ModuloSistema.Fiscal_NFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fiscal_NFe, "")
            Case Comum.Enumerador.ModuloSistema.Fiscal_CTe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fiscal_CTe, "")
            Case Comum.Enumerador.ModuloSistema.Valor_Interop
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Valor_Interop, "")
            Case Comum.Enumerador.ModuloSistema.ContaSAL
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ContaSAL, "")
            Case Comum.Enumerador.ModuloSistema.FIN_CRED
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FIN_CRED, "")
            Case Comum.Enumerador.ModuloSistema.FIN_CRED_Service
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FIN_CRED_Service, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Reuses a caller's BancoDeDados, so this object shares that caller's connection and any
    ''' transaction on it. The Friend _consultar and _obter need this, because they never open the
    ''' connection themselves.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Valor.Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO

    End Sub
    ''' <summary>
    ''' Every method reaches the connection through this property rather than through the field.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return (_BDados)
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
    ''' <summary>
    ''' Returns one BO per row the DAL yields, in reader order. The default 0 is passed through
    ''' unchanged, and when there are no rows the result is an empty list rather than Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdGrupoTributacaoPIS As Integer = 0) As List(Of GrupoTributacaoPISBO)

        Dim oGrupoTributacaoPISDAL As IGrupoTributacaoPISDAL = FabricaDeDados.FabricarGrupoTributacaoPISDAL
        Dim oDataReader As Common.DbDataReader = Nothing
        Dim oGrupoTributacaoPISs As New List(Of GrupoTributacaoPISBO)
        Dim oGrupoTributacaoPISBO As GrupoTributacaoPISBO


        Try
            ' The connection opens before the permission check because _acessoPermitido loads the
            ' user through BDados.
            BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            oDataReader = oGrupoTributacaoPISDAL._consultar(BDados, CdGrupoTributacaoPIS)


            While oDataReader.Read
                ' Each BO gets the same BDados so it can later persist itself over this
                ' connection.
                oGrupoTributacaoPISBO = New GrupoTributacaoPISBO(BDados)
                With oGrupoTributacaoPISBO
                    ' A NULL column becomes the empty value of its type: 0 for numbers, False for
                    ' Ic_Sincronizado and String.Empty for the name. Non-null values are converted
                    ' implicitly to the BO's property types.
                    If Not oDataReader.Item("Cd_GrupoTributacaoPIS") Is DBNull.Value Then .CdGrupoTributacaoPIS = oDataReader.Item("Cd_GrupoTributacaoPIS") Else .CdGrupoTributacaoPIS = 0
                    If Not oDataReader.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = oDataReader.Item("Ic_Sincronizado") Else .IcSincronizado = CType(0, Boolean)
                    If Not oDataReader.Item("Nm_GrupoTributacaoPIS") Is DBNull.Value Then .NmGrupoTributacaoPIS = oDataReader.Item("Nm_GrupoTributacaoPIS") Else .NmGrupoTributacaoPIS = String.Empty
                    If Not oDataReader.Item("No_CstEntrada") Is DBNull.Value Then .NoCstEntrada = oDataReader.Item("No_CstEntrada") Else .NoCstEntrada = 0
                    If Not oDataReader.Item("No_CstSaida") Is DBNull.Value Then .NoCstSaida = oDataReader.Item("No_CstSaida") Else .NoCstSaida = 0
                    If Not oDataReader.Item("No_NaturezaReceita") Is DBNull.Value Then .NoNaturezaReceita = oDataReader.Item("No_NaturezaReceita") Else .NoNaturezaReceita = 0
                    If Not oDataReader.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = oDataReader.Item("No_CheckSum") Else .NoCheckSum = 0
                End With
                oGrupoTributacaoPISs.Add(oGrupoTributacaoPISBO)

            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' This runs on success and on failure alike, so Consultar never leaves the connection
            ' open.
            BDados.FecharConexao()
            If Not oDataReader Is Nothing Then oDataReader.Close()
        End Try
        Return oGrupoTributacaoPISs
    End Function
    ''' <summary>
    ''' Returns a BO for the first row only, or Nothing if the DAL yields no row. Comparing an
    ''' Integer with Nothing tests for 0, so Obter(0) throws before any database work.
    ''' </summary>
    Public Function Obter(ByRef CdGrupoTributacaoPIS As Integer) As GrupoTributacaoPISBO
        If CdGrupoTributacaoPIS = Nothing Then
            Throw New Exception("Erro na consulta da GrupoTributacaoPIS, não foi informado o código para pesquisa")
        End If
        Dim oGrupoTributacaoPISDAL As IGrupoTributacaoPISDAL = FabricaDeDados.FabricarGrupoTributacaoPISDAL
        Dim oDataReader As Common.DbDataReader
        Dim oGrupoTributacaoPISBO As GrupoTributacaoPISBO = Nothing

        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            oDataReader = oGrupoTributacaoPISDAL._obter(BDados, CdGrupoTributacaoPIS)

            If oDataReader.Read Then
                oGrupoTributacaoPISBO = New GrupoTributacaoPISBO(BDados)
                With oGrupoTributacaoPISBO
                    If Not oDataReader.Item("Cd_GrupoTributacaoPIS") Is DBNull.Value Then .CdGrupoTributacaoPIS = oDataReader.Item("Cd_GrupoTributacaoPIS") Else .CdGrupoTributacaoPIS = 0
                    If Not oDataReader.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = oDataReader.Item("Ic_Sincronizado") Else .IcSincronizado = CType(0, Boolean)
                    If Not oDataReader.Item("Nm_GrupoTributacaoPIS") Is DBNull.Value Then .NmGrupoTributacaoPIS = oDataReader.Item("Nm_GrupoTributacaoPIS") Else .NmGrupoTributacaoPIS = String.Empty
                    If Not oDataReader.Item("No_CstEntrada") Is DBNull.Value Then .NoCstEntrada = oDataReader.Item("No_CstEntrada") Else .NoCstEntrada = 0
                    If Not oDataReader.Item("No_CstSaida") Is DBNull.Value Then .NoCstSaida = oDataReader.Item("No_CstSaida") Else .NoCstSaida = 0
                    If Not oDataReader.Item("No_NaturezaReceita") Is DBNull.Value Then .NoNaturezaReceita = oDataReader.Item("No_NaturezaReceita") Else .NoNaturezaReceita = 0
                    If Not oDataReader.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = oDataReader.Item("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not oDataReader Is Nothing Then oDataReader.Close()
        End Try
        Return oGrupoTributacaoPISBO
    End Function
    ''' <summary>
    ''' Uses the same mapping as Consultar but never opens or closes the connection. It therefore
    ''' only works while BDados is already open, for example inside a caller's TransactionScope.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdGrupoTributacaoPIS As Integer = 0) As List(Of GrupoTributacaoPISBO)

        Dim oGrupoTributacaoPISDAL As IGrupoTributacaoPISDAL = FabricaDeDados.FabricarGrupoTributacaoPISDAL
        Dim oDataReader As Common.DbDataReader = Nothing
        Dim oGrupoTributacaoPISs As New List(Of GrupoTributacaoPISBO)
        Dim oGrupoTributacaoPISBO As GrupoTributacaoPISBO


        Try
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            oDataReader = oGrupoTributacaoPISDAL._consultar(BDados, CdGrupoTributacaoPIS)


            While oDataReader.Read
                oGrupoTributacaoPISBO = New GrupoTributacaoPISBO(BDados)
                With oGrupoTributacaoPISBO
                    If Not oDataReader.Item("Cd_GrupoTributacaoPIS") Is DBNull.Value Then .CdGrupoTributacaoPIS = oDataReader.Item("Cd_GrupoTributacaoPIS") Else .CdGrupoTributacaoPIS = 0
                    If Not oDataReader.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = oDataReader.Item("Ic_Sincronizado") Else .IcSincronizado = CType(0, Boolean)
                    If Not oDataReader.Item("Nm_GrupoTributacaoPIS") Is DBNull.Value Then .NmGrupoTributacaoPIS = oDataReader.Item("Nm_GrupoTributacaoPIS") Else .NmGrupoTributacaoPIS = String.Empty
                    If Not oDataReader.Item("No_CstEntrada") Is DBNull.Value Then .NoCstEntrada = oDataReader.Item("No_CstEntrada") Else .NoCstEntrada = 0
                    If Not oDataReader.Item("No_CstSaida") Is DBNull.Value Then .NoCstSaida = oDataReader.Item("No_CstSaida") Else .NoCstSaida = 0
                    If Not oDataReader.Item("No_NaturezaReceita") Is DBNull.Value Then .NoNaturezaReceita = oDataReader.Item("No_NaturezaReceita") Else .NoNaturezaReceita = 0
                    If Not oDataReader.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = oDataReader.Item("No_CheckSum") Else .NoCheckSum = 0
                End With
                oGrupoTributacaoPISs.Add(oGrupoTributacaoPISBO)

            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection stays as the caller left it.
            If Not oDataReader Is Nothing Then oDataReader.Close()
        End Try
        Return oGrupoTributacaoPISs
    End Function
    ''' <summary>
    ''' Works like Obter but never touches the connection; a code of 0 still throws first.
    ''' </summary>
    Friend Function _obter(ByRef CdGrupoTributacaoPIS As Integer) As GrupoTributacaoPISBO
        If CdGrupoTributacaoPIS = Nothing Then
            Throw New Exception("Erro na consulta da GrupoTributacaoPIS, não foi informado o código para pesquisa")
        End If
        Dim oGrupoTributacaoPISDAL As IGrupoTributacaoPISDAL = FabricaDeDados.FabricarGrupoTributacaoPISDAL
        Dim oDataReader As Common.DbDataReader
        Dim oGrupoTributacaoPISBO As GrupoTributacaoPISBO = Nothing

        Try
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            oDataReader = oGrupoTributacaoPISDAL._obter(BDados, CdGrupoTributacaoPIS)

            If oDataReader.Read Then
                oGrupoTributacaoPISBO = New GrupoTributacaoPISBO(BDados)
                With oGrupoTributacaoPISBO
                    If Not oDataReader.Item("Cd_GrupoTributacaoPIS") Is DBNull.Value Then .CdGrupoTributacaoPIS = oDataReader.Item("Cd_GrupoTributacaoPIS") Else .CdGrupoTributacaoPIS = 0
                    If Not oDataReader.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = oDataReader.Item("Ic_Sincronizado") Else .IcSincronizado = CType(0, Boolean)
                    If Not oDataReader.Item("Nm_GrupoTributacaoPIS") Is DBNull.Value Then .NmGrupoTributacaoPIS = oDataReader.Item("Nm_GrupoTributacaoPIS") Else .NmGrupoTributacaoPIS = String.Empty
                    If Not oDataReader.Item("No_CstEntrada") Is DBNull.Value Then .NoCstEntrada = oDataReader.Item("No_CstEntrada") Else .NoCstEntrada = 0
                    If Not oDataReader.Item("No_CstSaida") Is DBNull.Value Then .NoCstSaida = oDataReader.Item("No_CstSaida") Else .NoCstSaida = 0
                    If Not oDataReader.Item("No_NaturezaReceita") Is DBNull.Value Then .NoNaturezaReceita = oDataReader.Item("No_NaturezaReceita") Else .NoNaturezaReceita = 0
                    If Not oDataReader.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = oDataReader.Item("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If Not oDataReader Is Nothing Then oDataReader.Close()
        End Try
        Return oGrupoTributacaoPISBO
    End Function
    ''' <summary>
    ''' Saves only the BOs whose FoiAtualizado is True, all in one new transaction. If any _salvar
    ''' throws, Complete is never reached, and disposing the scope rolls back the saves already made
    ''' in the batch.
    ''' </summary>
    Public Sub Salvar(ByRef GrupoTributacaoPISBO As List(Of GrupoTributacaoPISBO))
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection is closed after the check and reopened inside the scope. An ADO.NET
            ' connection opened before a TransactionScope does not enlist in that scope's ambient
            ' transaction.
            BDados.FecharConexao()
            ' RequiresNew gives a transaction that is independent of any ambient transaction the
            ' caller holds, so this batch commits or rolls back on its own.
            Using oEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each oBO As GrupoTributacaoPISBO In GrupoTributacaoPISBO
                    If oBO.FoiAtualizado = True Then
                        ' Each BO is rebound to this class's BDados before saving, so it writes
                        ' over the connection inside the scope, whatever BDados it was created
                        ' with.
                        oBO.DefinirBDados(BDados)
                        oBO._salvar()
                    End If
                Next
                ' Reached only after every updated BO has saved; without it, disposing the scope
                ' rolls everything back.
                oEscopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection reopened inside the scope, and also runs when the check or a
            ' save throws.
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-BO save. Unlike the list overload, it saves whatever the value of FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef GrupoTributacaoPISBO As GrupoTributacaoPISBO)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using oEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                GrupoTributacaoPISBO.DefinirBDados(BDados)
                GrupoTributacaoPISBO._salvar()
                oEscopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns an unsaved BO bound to BDados after an Alterar check. The Finally block still closes
    ''' the connection once the return value has been built.
    ''' </summary>
    Public Function Novo() As GrupoTributacaoPISBO
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New GrupoTributacaoPISBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function
    ''' <summary>
    ''' Returns whatever the BO's _incluir yields. Unlike Salvar and Excluir, this runs on the plain
    ''' connection with no TransactionScope.
    ''' </summary>
    Public Function Incluir(ByRef GrupoTributacaoPIS As GrupoTributacaoPISBO) As Integer
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            GrupoTributacaoPIS.DefinirBDados(BDados)
            Return GrupoTributacaoPIS._incluir
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Alters one BO over the open connection, with no TransactionScope around it, so a failure
    ''' part-way is not rolled back here.
    ''' </summary>
    Public Sub Alterar(ByRef GrupoTributacaoPIS As GrupoTributacaoPISBO)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            GrupoTributacaoPIS.DefinirBDados(BDados)
            GrupoTributacaoPIS._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every BO in the list in one new transaction. A failure on any item skips Complete,
    ''' so disposing the scope rolls back the deletions already made.
    ''' </summary>
    Public Sub Excluir(ByRef GrupoTributacaoPISBO As List(Of GrupoTributacaoPISBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            Using oEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each oGrupoTributacaoPIS As GrupoTributacaoPISBO In GrupoTributacaoPISBO
                    oGrupoTributacaoPIS.DefinirBDados(BDados)
                    oGrupoTributacaoPIS._excluir()

                Next
                oEscopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-item delete, using the same close-then-reopen-inside-scope order as the list
    ''' overload.
    ''' </summary>
    Public Sub Excluir(ByRef GrupoTributacaoPISBO As GrupoTributacaoPISBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            Using oEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                GrupoTributacaoPISBO.DefinirBDados(BDados)
                GrupoTributacaoPISBO._excluir()
                oEscopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the user through Contexto._obterUsuario, which needs BDados, then matches dsMetodo
    ''' exactly against the five names in the Select Case. Each of those five yields True. Any other
    ''' string, such as "Gravar", throws ErroGenericoException instead of returning False, so
    ''' callers that test for False never see that case.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim icPermitido As Boolean = False
        Dim oUsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                icPermitido = True
            Case "Incluir"
                icPermitido = True
            Case "Alterar"
                icPermitido = True
            Case "Excluir"
                icPermitido = True
            Case "Impremir"
                icPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return icPermitido
    End Function
End Class
