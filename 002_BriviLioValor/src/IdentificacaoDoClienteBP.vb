' Implements the business-process layer for client identification records. Each public method
' opens the connection held in a BancoDeDados and checks the operation through _acessoPermitido.
' Reads go to a DAL from FabricaDeDados, and each reader row is mapped into an
' IdentificacaoDoClienteBO, with DBNull turned into Nothing or String.Empty. Writes hand the work
' to the BO's own _salvar, _incluir, _alterar or _excluir after binding it to this connection with
' DefinirBDados. The Friend methods _consultar and _obter do the same reads but never open or
' close the connection, so a caller must already hold it open.
Imports BriviLio.Valor.Comum

Public Class IdentificacaoDoClienteBP

    ''' <summary>
    ''' Single database handle shared by every method here and handed to every BO this class creates
    ''' or saves. With the Friend constructor it is the same object the calling code uses.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' An instance is unusable without a module, so this constructor always throws. Callers must
    ''' use one of the overloads that supply a module or an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe IdentificacaoDoClienteBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module creates a BancoDeDados for that same module, with an empty second
    ''' argument. Any ModuloSistema value not listed leaves _BDados as Nothing. Every method below
    ''' then calls Me.BDados, so an unlisted module fails at the first call.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema

            Case Enumerador.ModuloSistema.LojaVirtual
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.LojaVirtual, "")

            Case Enumerador.ModuloSistema.PontoDeVenda
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.PontoDeVenda, "")

            Case Enumerador.ModuloSistema.OrdemDeServico
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.OrdemDeServico, "")

            Case Enumerador.ModuloSistema.Financeiro
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")

            Case Enumerador.ModuloSistema.WebServices
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.WebServices, "")

            Case Enumerador.ModuloSistema.Sped
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Sped, "")

            Case Enumerador.ModuloSistema.NFe
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.NFe, "")

            Case Enumerador.ModuloSistema.CTe
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.CTe, "")

            Case Enumerador.ModuloSistema.Clientes
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Clientes, "")

            Case Enumerador.ModuloSistema.AutoAtendimento
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.AutoAtendimento, "")

            Case Enumerador.ModuloSistema.Cartorio
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Cartorio, "")

        End Select

        _usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already owns instead of creating one. Other code can then
    ''' run _consultar and _obter on a connection it opened itself, inside its own transaction.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)

        _BDados = BDados
        _usuarioVO = UsuarioVO

    End Sub

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoIdentificacaoDoCliente(ByVal DsAndamento As String)


    ''' <summary>
    ''' Optional Integer parameters defaulting to Nothing arrive as 0, and the string defaults to
    ''' "". The DAL decides how 0 and "" filter the query. The result is an empty list, not Nothing,
    ''' when no rows come back.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdCliente As Integer = Nothing, _
                              Optional ByVal CdPessoaUsuaria As Integer = Nothing, _
                              Optional ByVal IdCampoExtraCF As String = "") As List(Of IdentificacaoDoClienteBO)

        Dim _IdentificacaoDoClienteDAO As IIdentificacaoDoClienteDAL = FabricaDeDados.FabricarIdentificacaoDoClienteDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim _Lista As New List(Of IdentificacaoDoClienteBO)
        Try

            ' The connection has to be open before the permission check, because _acessoPermitido
            ' loads the user through Contexto._obterUsuario on this same BDados.
            Me.BDados.AbrirConexao()

            If (_acessoPermitido("Consultar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = _IdentificacaoDoClienteDAO._consultar(Me.BDados, CdCliente, CdPessoaUsuaria, IdCampoExtraCF)

            While dr.Read

                ' Each row gets its own BO, bound to this BP's BDados, so later saves on it use
                ' the same database.
                Dim _Item As New IdentificacaoDoClienteBO(Me.BDados)

                With _Item

                    ' Every column is checked for DBNull before assignment. Code columns and flags
                    ' get Nothing, which is the default of the property's type. The text columns
                    ' Id_CampoExtraCF and Nm_IdentificacaoDoCliente get String.Empty, so callers
                    ' can compare them with "" without a null check.
                    If (dr("Cd_Cliente") Is DBNull.Value) Then
                        .CdCliente = Nothing
                    Else
                        .CdCliente = dr("Cd_Cliente")
                    End If
                    If (dr("Cd_PessoaUsuaria") Is DBNull.Value) Then
                        .CdPessoaUsuaria = Nothing
                    Else
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    End If
                    If (dr("Ic_Sincronizado") Is DBNull.Value) Then
                        .IcSincronizado = Nothing
                    Else
                        .IcSincronizado = dr("Ic_Sincronizado")
                    End If
                    If (dr("Id_CampoExtraCF") Is DBNull.Value) Then
                        .IdCampoExtraCF = String.Empty
                    Else
                        .IdCampoExtraCF = dr("Id_CampoExtraCF")
                    End If
                    If (dr("Nm_IdentificacaoDoCliente") Is DBNull.Value) Then
                        .NmIdentificacaoDoCliente = String.Empty
                    Else
                        .NmIdentificacaoDoCliente = dr("Nm_IdentificacaoDoCliente")
                    End If
                    If (dr("No_CheckSum") Is DBNull.Value) Then
                        .NoCheckSum = Nothing
                    Else
                        .NoCheckSum = dr("No_CheckSum")
                    End If
                End With
                _Lista.Add(_Item)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on error, so the connection opened at the start of the method is
            ' closed even when the permission check or the reader throws.
            Me.BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return _Lista

    End Function

    ''' <summary>
    ''' Returns a single record, or Nothing when the DAL finds no row. Only the first row is read
    ''' even if several match.
    ''' </summary>
    Public Function Obter(ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef IdCampoExtraCF As String) As IdentificacaoDoClienteBO

        ' Rejects the call only when all three keys are empty: CdCliente 0, CdPessoaUsuaria 0 and
        ' IdCampoExtraCF "". For example, Obter(0, 7, "") passes the guard, and Obter(0, 0, "")
        ' throws before any connection is opened.
        If CdCliente = Nothing And CdPessoaUsuaria = Nothing And IdCampoExtraCF = String.Empty Then
            Throw New Exception("Erro na consulta da IdentificacaoDoCliente, não foi informado o código para pesquisa")
        End If

        Dim _IdentificacaoDoClienteDAO As IIdentificacaoDoClienteDAL = FabricaDeDados.FabricarIdentificacaoDoClienteDAL()
        Dim dr As Common.DbDataReader
        Dim _IdentificacaoDoCliente As IdentificacaoDoClienteBO = Nothing
        Try

            Me.BDados.AbrirConexao()

            If (_acessoPermitido("Consultar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = _IdentificacaoDoClienteDAO._obter(Me.BDados, CdCliente, CdPessoaUsuaria, IdCampoExtraCF)

            ' If rather than While: any rows after the first are ignored, and the reader is closed
            ' in Finally.
            If dr.Read Then

                Dim _Item As New IdentificacaoDoClienteBO(Me.BDados)

                With _Item

                    If (dr("Cd_Cliente") Is DBNull.Value) Then
                        .CdCliente = Nothing
                    Else
                        .CdCliente = dr("Cd_Cliente")
                    End If
                    If (dr("Cd_PessoaUsuaria") Is DBNull.Value) Then
                        .CdPessoaUsuaria = Nothing
                    Else
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    End If
                    If (dr("Ic_Sincronizado") Is DBNull.Value) Then
                        .IcSincronizado = Nothing
                    Else
                        .IcSincronizado = dr("Ic_Sincronizado")
                    End If
                    If (dr("Id_CampoExtraCF") Is DBNull.Value) Then
                        .IdCampoExtraCF = String.Empty
                    Else
                        .IdCampoExtraCF = dr("Id_CampoExtraCF")
                    End If
                    If (dr("Nm_IdentificacaoDoCliente") Is DBNull.Value) Then
                        .NmIdentificacaoDoCliente = String.Empty
                    Else
                        .NmIdentificacaoDoCliente = dr("Nm_IdentificacaoDoCliente")
                    End If
                    If (dr("No_CheckSum") Is DBNull.Value) Then
                        .NoCheckSum = Nothing
                    Else
                        .NoCheckSum = dr("No_CheckSum")
                    End If
                End With
                _IdentificacaoDoCliente = _Item
            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return _IdentificacaoDoCliente

    End Function

    ''' <summary>
    ''' Same query and mapping as Consultar, but without AbrirConexao or FecharConexao. The caller
    ''' must already have BDados open, typically through the Friend constructor. Only the reader is
    ''' closed here, so the caller's connection and any transaction on it stay usable afterwards.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdCliente As Integer = Nothing, _
                              Optional ByVal CdPessoaUsuaria As Integer = Nothing, _
                              Optional ByVal IdCampoExtraCF As String = "") As List(Of IdentificacaoDoClienteBO)

        Dim _IdentificacaoDoClienteDAO As IIdentificacaoDoClienteDAL = FabricaDeDados.FabricarIdentificacaoDoClienteDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim _Lista As New List(Of IdentificacaoDoClienteBO)
        Try

            If (_acessoPermitido("Consultar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = _IdentificacaoDoClienteDAO._consultar(Me.BDados, CdCliente, CdPessoaUsuaria, IdCampoExtraCF)

            While dr.Read

                Dim _Item As New IdentificacaoDoClienteBO(Me.BDados)

                With _Item

                    If (dr("Cd_Cliente") Is DBNull.Value) Then
                        .CdCliente = Nothing
                    Else
                        .CdCliente = dr("Cd_Cliente")
                    End If
                    If (dr("Cd_PessoaUsuaria") Is DBNull.Value) Then
                        .CdPessoaUsuaria = Nothing
                    Else
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    End If
                    If (dr("Ic_Sincronizado") Is DBNull.Value) Then
                        .IcSincronizado = Nothing
                    Else
                        .IcSincronizado = dr("Ic_Sincronizado")
                    End If
                    If (dr("Id_CampoExtraCF") Is DBNull.Value) Then
                        .IdCampoExtraCF = String.Empty
                    Else
                        .IdCampoExtraCF = dr("Id_CampoExtraCF")
                    End If
                    If (dr("Nm_IdentificacaoDoCliente") Is DBNull.Value) Then
                        .NmIdentificacaoDoCliente = String.Empty
                    Else
                        .NmIdentificacaoDoCliente = dr("Nm_IdentificacaoDoCliente")
                    End If
                    If (dr("No_CheckSum") Is DBNull.Value) Then
                        .NoCheckSum = Nothing
                    Else
                        .NoCheckSum = dr("No_CheckSum")
                    End If
                End With
                _Lista.Add(_Item)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return _Lista

    End Function

    ''' <summary>
    ''' Friend counterpart of Obter, with the same all-empty guard and first-row-only mapping. It
    ''' leaves the connection state to the caller and only closes the reader.
    ''' </summary>
    Friend Function _obter(ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef IdCampoExtraCF As String) As IdentificacaoDoClienteBO

        If CdCliente = Nothing And CdPessoaUsuaria = Nothing And IdCampoExtraCF = String.Empty Then
            Throw New Exception("Erro na consulta da IdentificacaoDoCliente, não foi informado o código para pesquisa")
        End If

        Dim _IdentificacaoDoClienteDAO As IIdentificacaoDoClienteDAL = FabricaDeDados.FabricarIdentificacaoDoClienteDAL()
        Dim dr As Common.DbDataReader
        Dim _IdentificacaoDoCliente As IdentificacaoDoClienteBO = Nothing
        Try

            If (_acessoPermitido("Consultar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = _IdentificacaoDoClienteDAO._obter(Me.BDados, CdCliente, CdPessoaUsuaria, IdCampoExtraCF)

            If dr.Read Then

                Dim _Item As New IdentificacaoDoClienteBO(Me.BDados)

                With _Item

                    If (dr("Cd_Cliente") Is DBNull.Value) Then
                        .CdCliente = Nothing
                    Else
                        .CdCliente = dr("Cd_Cliente")
                    End If
                    If (dr("Cd_PessoaUsuaria") Is DBNull.Value) Then
                        .CdPessoaUsuaria = Nothing
                    Else
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    End If
                    If (dr("Ic_Sincronizado") Is DBNull.Value) Then
                        .IcSincronizado = Nothing
                    Else
                        .IcSincronizado = dr("Ic_Sincronizado")
                    End If
                    If (dr("Id_CampoExtraCF") Is DBNull.Value) Then
                        .IdCampoExtraCF = String.Empty
                    Else
                        .IdCampoExtraCF = dr("Id_CampoExtraCF")
                    End If
                    If (dr("Nm_IdentificacaoDoCliente") Is DBNull.Value) Then
                        .NmIdentificacaoDoCliente = String.Empty
                    Else
                        .NmIdentificacaoDoCliente = dr("Nm_IdentificacaoDoCliente")
                    End If
                    If (dr("No_CheckSum") Is DBNull.Value) Then
                        .NoCheckSum = Nothing
                    Else
                        .NoCheckSum = dr("No_CheckSum")
                    End If
                End With
                _IdentificacaoDoCliente = _Item
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return _IdentificacaoDoCliente

    End Function

    ''' <summary>
    ''' The permission check runs on a short-lived connection. That connection is closed and
    ''' reopened inside a RequiresNew TransactionScope, so every save in the list is opened within
    ''' one new transaction. If any _salvar throws, scope.Complete is skipped and disposing the
    ''' scope rolls the whole batch back.
    ''' </summary>
    Public Sub Salvar(ByRef IdentificacaoDoClienteBO As List(Of IdentificacaoDoClienteBO))
        Try
            Me.BDados.AbrirConexao()

            If (_acessoPermitido("Alterar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()

            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                For Each item As IdentificacaoDoClienteBO In IdentificacaoDoClienteBO
                    ' Only items flagged by foiAtualizado are written. Unchanged items in the list
                    ' are skipped without touching the database.
                    If item.foiAtualizado Then
                        ' Rebinds the item to this BP's connection before saving. Items may have
                        ' been built with another BancoDeDados, for instance by a different BP.
                        item.DefinirBDados(Me.BDados)
                        item._salvar()
                    End If

                Next

                ' Marks the transaction to commit when the Using block disposes the scope. Without
                ' this call, leaving the block rolls back every save above.
                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Same transaction pattern as the list overload, but the item is saved unconditionally, with
    ''' no foiAtualizado check.
    ''' </summary>
    Public Sub Salvar(ByRef IdentificacaoDoClienteBO As IdentificacaoDoClienteBO)
        Try
            Me.BDados.AbrirConexao()

            If (_acessoPermitido("Alterar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()

            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                IdentificacaoDoClienteBO.DefinirBDados(Me.BDados)
                IdentificacaoDoClienteBO._salvar()

                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Checks the Alterar permission, not Incluir, and returns a blank BO bound to BDados. Finally
    ''' closes the connection after the return value is built, so the BO comes back with a closed
    ''' connection. Incluir or Salvar rebinds and reopens it.
    ''' </summary>
    Public Function Novo() As IdentificacaoDoClienteBO
        Try
            Me.BDados.AbrirConexao()

            If (_acessoPermitido("Alterar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New IdentificacaoDoClienteBO(Me.BDados)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Returns whatever Integer _incluir produces. No TransactionScope is created here, so the
    ''' insert runs on the plain open connection or on any ambient transaction the caller already
    ''' holds.
    ''' </summary>
    Public Function Incluir(ByRef IdentificacaoDoCliente As IdentificacaoDoClienteBO) As Integer
        Try
            Me.BDados.AbrirConexao()

            If (_acessoPermitido("Incluir") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            IdentificacaoDoCliente.DefinirBDados(Me.BDados)

            Return IdentificacaoDoCliente._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Like Incluir, it runs _alterar directly on the open connection without opening a new
    ''' TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef IdentificacaoDoCliente As IdentificacaoDoClienteBO)
        Try
            Me.BDados.AbrirConexao()

            If (_acessoPermitido("Alterar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            IdentificacaoDoCliente.DefinirBDados(Me.BDados)

            IdentificacaoDoCliente._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Every item is deleted regardless of any change flag. All deletions share one RequiresNew
    ''' transaction, so either the whole list is removed or, if one _excluir throws, none is.
    ''' </summary>
    Public Sub Excluir(ByRef IdentificacaoDoClienteBO As List(Of IdentificacaoDoClienteBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            If (_acessoPermitido("Excluir") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                ' Each item is bound to this connection before deleting, for the same reason as in
                ' Salvar.
                For Each item In IdentificacaoDoClienteBO
                    item.DefinirBDados(Me.BDados)
                    item._excluir()
                Next

                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex

        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item delete using the same close, reopen and RequiresNew pattern as the list
    ''' overload, so the deletion commits only when _excluir returns normally.
    ''' </summary>
    Public Sub Excluir(ByRef IdentificacaoDoClienteBO As IdentificacaoDoClienteBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            If (_acessoPermitido("Excluir") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                IdentificacaoDoClienteBO.DefinirBDados(Me.BDados)
                IdentificacaoDoClienteBO._excluir()
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#Region "Controle de Acesso"

    ''' <summary>
    ''' Loads the current user through Contexto._obterUsuario, which needs BDados open. That is why
    ''' callers open the connection first. The decision itself depends only on dsMetodo. Each of the
    ''' five names listed returns True, any other string throws, and the function never returns
    ''' False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim retorno As Boolean = False
        Dim _Usuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        Select Case dsMetodo
            Case "Consultar"
                Return True 'todo mundo pode consultar
            Case "Incluir"
                Return True
            Case "Alterar"
                Return True
            Case "Excluir"
                Return True
            Case "Impremir"
                Return True
        End Select

        ' Reached only for a name not in the Select, such as "Imprimir", which differs from the
        ' listed "Impremir". That call would throw with the message "O usuário não tem permissão
        ' para modulo  : Imprimir procure o suporte técnico".
        Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
    Return retorno
    End Function

#End Region

End Class
