''' <summary>
''' Provides permission-checked reads, inserts, updates and deletes of CarCob records, turning
''' database rows into CarCobBO objects and passing writes to those objects. Every public method
''' opens the shared BancoDeDados connection, checks the user's CarCob flag through
''' _acessoPermitido, and closes the connection in Finally. The Friend methods _consultar and _obter
''' do the same reads without opening or closing, so a caller that already holds the connection open
''' can reuse it. List saves and deletes, and single saves and deletes, check permission on one
''' connection, close it, then reopen it inside a new TransactionScope so the writes commit
''' together.
''' </summary>
Public Class CarCobBP
    ''' <summary>
    ''' Connection wrapper shared by every method here; it is also handed to each CarCobBO through
    ''' its constructor or DefinirBDados, so the objects read and write through this same
    ''' connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Identity passed to Contexto._obterUsuario on each permission check; the permission flags are
    ''' read from the UsuarioBO it returns.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO
    ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Always throws, so an instance can only be built with a module or an existing BancoDeDados.
    ''' </summary>
    Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe CarCobBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a new BancoDeDados for the given module, with an empty string as the second argument.
    ''' Any module value not listed in the Select matches no Case and leaves _BDados as Nothing.
    ''' </summary>
    Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Clientes
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Clientes, "")
            Case Comum.Enumerador.ModuloSistema.Compras
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Compras, "")
            Case Comum.Enumerador.ModuloSistema.Faturamento
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Faturamento, "")
            Case Comum.Enumerador.ModuloSistema.Financeiro
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case Comum.Enumerador.ModuloSistema.Estoque
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Estoque, "")
            Case Comum.Enumerador.ModuloSistema.FiscalFatSaida
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FiscalFatSaida, "")
            Case Comum.Enumerador.ModuloSistema.FiscalEntSaida
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FiscalEntSaida, "")
            Case Comum.Enumerador.ModuloSistema.CTe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTe, "")
            Case Comum.Enumerador.ModuloSistema.Vendedor
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Vendedor, "")
            Case Comum.Enumerador.ModuloSistema.ContasReceber
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ContasReceber, "")
            Case Comum.Enumerador.ModuloSistema.Empresa
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Empresa, "")
        End Select

        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already owns instead of creating one, so this object works
    ''' on the same connection as the caller.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

#Region "CONSULTA"
    ''' <summary>
    ''' The optional keys default to Nothing, which for Integer is 0; both are passed unchanged to
    ''' the DAL filter. If no row matches, an empty list is returned, never Nothing.
    ''' </summary>
    Function Consultar(Optional CdCarCob As Integer = Nothing, Optional CdPessoaUsuaria As Integer = Nothing) As List(Of CarCobBO)
        Dim iCarCobDAL As ICarCobDAL = FabricaDeDados.FabricarCarCobDAL()
        Dim drCarCob As Data.Common.DbDataReader = Nothing
        Dim CarCobBO As New List(Of CarCobBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through this same BDados.
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drCarCob = iCarCobDAL._consultar(Me.BDados, CdCarCob, CdPessoaUsuaria)

            While drCarCob.Read()

                Dim CarCob As New CarCobBO(Me.BDados)
                With CarCob
                    ' Each column is tested against DBNull before conversion: a null integer
                    ' becomes 0, a null name becomes String.Empty, and a null Ic_Sincronizado
                    ' becomes Nothing.
                    If drCarCob.Item("Cd_CarCob") IsNot Convert.DBNull Then
                        .CdCarCob = CType(drCarCob.Item("Cd_CarCob"), Integer)
                    Else
                        .CdCarCob = 0
                    End If

                    If drCarCob.Item("Cd_PessoaUsuaria") IsNot Convert.DBNull Then
                        .CdPessoaUsuaria = CType(drCarCob.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If drCarCob.Item("Ic_Sincronizado") IsNot Convert.DBNull Then
                        .IcSincronizado = CType(drCarCob.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If drCarCob.Item("Nm_CarCob") IsNot Convert.DBNull Then
                        .NmCarCob = CType(drCarCob.Item("Nm_CarCob"), String)
                    Else
                        .NmCarCob = String.Empty
                    End If

                    If drCarCob.Item("No_CheckSum") IsNot Convert.DBNull Then
                        .NoCheckSum = CType(drCarCob.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                CarCobBO.Add(CarCob)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs even when the permission check or the read throws, so the connection is closed
            ' after a failure too; the reader is closed after the connection.
            Me.BDados.FecharConexao()
            If drCarCob IsNot Nothing Then
                drCarCob.Close()
            End If
        End Try
        Return CarCobBO
    End Function

    ''' <summary>
    ''' At least one key must be nonzero. For example, Obter(5, 0) continues, but Obter(0, 0) throws
    ''' before any connection is opened, because Nothing compares equal to 0.
    ''' </summary>
    Function Obter(ByRef CdCarCob As Integer,
                   ByRef CdPessoaUsuaria As Integer) As CarCobBO
        If CdCarCob = Nothing And CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da CarCob, não foi informado o código para pesquisa")
        End If

        Dim iCarCobDAL As ICarCobDAL = FabricaDeDados.FabricarCarCobDAL()
        Dim drCarCob As Data.Common.DbDataReader = Nothing
        Dim CarCob As CarCobBO = Nothing
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drCarCob = iCarCobDAL._obter(Me.BDados, CdCarCob, CdPessoaUsuaria)

            ' Only the first row is mapped and any further rows are ignored. If no row is
            ' returned, CarCob stays Nothing and the method returns Nothing.
            If drCarCob.Read() = True Then
                CarCob = New CarCobBO(Me.BDados)
                With CarCob
                    If drCarCob.Item("Cd_CarCob") IsNot Convert.DBNull Then
                        .CdCarCob = CType(drCarCob.Item("Cd_CarCob"), Integer)
                    Else
                        .CdCarCob = 0
                    End If

                    If drCarCob.Item("Cd_PessoaUsuaria") IsNot Convert.DBNull Then
                        .CdPessoaUsuaria = CType(drCarCob.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If drCarCob.Item("Ic_Sincronizado") IsNot Convert.DBNull Then
                        .IcSincronizado = CType(drCarCob.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If drCarCob.Item("Nm_CarCob") IsNot Convert.DBNull Then
                        .NmCarCob = CType(drCarCob.Item("Nm_CarCob"), String)
                    Else
                        .NmCarCob = String.Empty
                    End If

                    If drCarCob.Item("No_CheckSum") IsNot Convert.DBNull Then
                        .NoCheckSum = CType(drCarCob.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If drCarCob IsNot Nothing Then
                drCarCob.Close()
            End If
        End Try

        Return CarCob
    End Function

    ''' <summary>
    ''' Same query and mapping as Consultar, but it neither opens nor closes BDados, so the caller
    ''' must already hold the connection open, for example a CarCobBP built with the Friend
    ''' constructor.
    ''' </summary>
    Friend Function _consultar(Optional CdCarCob As Integer = Nothing,
                               Optional CdPessoaUsuaria As Integer = Nothing) As List(Of CarCobBO)

        Dim iCarCobDAL As ICarCobDAL = FabricaDeDados.FabricarCarCobDAL()
        Dim drCarCob As Data.Common.DbDataReader = Nothing
        Dim CarCobBO As New List(Of CarCobBO)
        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drCarCob = iCarCobDAL._consultar(Me.BDados, CdCarCob, CdPessoaUsuaria)

            While drCarCob.Read()

                Dim CarCob As New CarCobBO(Me.BDados)
                With CarCob

                    If drCarCob.Item("Cd_CarCob") IsNot Convert.DBNull Then
                        .CdCarCob = CType(drCarCob.Item("Cd_CarCob"), Integer)
                    Else
                        .CdCarCob = 0
                    End If

                    If drCarCob.Item("Cd_PessoaUsuaria") IsNot Convert.DBNull Then
                        .CdPessoaUsuaria = CType(drCarCob.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If drCarCob.Item("Ic_Sincronizado") IsNot Convert.DBNull Then
                        .IcSincronizado = CType(drCarCob.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If drCarCob.Item("Nm_CarCob") IsNot Convert.DBNull Then
                        .NmCarCob = CType(drCarCob.Item("Nm_CarCob"), String)
                    Else
                        .NmCarCob = String.Empty
                    End If

                    If drCarCob.Item("No_CheckSum") IsNot Convert.DBNull Then
                        .NoCheckSum = CType(drCarCob.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                CarCobBO.Add(CarCob)
            End While

        Catch ex As Exception
            Throw ex
        Finally

            ' Only the reader is closed here; the connection is left as the caller had it.
            If drCarCob IsNot Nothing Then
                drCarCob.Close()
            End If

        End Try

        Return CarCobBO
    End Function

    ''' <summary>
    ''' Same rule and mapping as Obter, without opening or closing the connection. It returns
    ''' Nothing when no row matches.
    ''' </summary>
    Friend Function _obter(ByRef CdCarCob As Integer, _
                           ByRef CdPessoaUsuaria As Integer) As CarCobBO
        If CdCarCob = Nothing And CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da CarCob, não foi informado o código para pesquisa")
        End If

        Dim iCarCobDAL As ICarCobDAL = FabricaDeDados.FabricarCarCobDAL()
        Dim drCarCob As Data.Common.DbDataReader = Nothing
        Dim CarCob As CarCobBO = Nothing
        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drCarCob = iCarCobDAL._obter(Me.BDados, CdCarCob, CdPessoaUsuaria)

            If drCarCob.Read() = True Then
                CarCob = New CarCobBO(Me.BDados)

                With CarCob
                    If drCarCob.Item("Cd_CarCob") IsNot Convert.DBNull Then
                        .CdCarCob = CType(drCarCob.Item("Cd_CarCob"), Integer)
                    Else
                        .CdCarCob = 0
                    End If

                    If drCarCob.Item("Cd_PessoaUsuaria") IsNot Convert.DBNull Then
                        .CdPessoaUsuaria = CType(drCarCob.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If drCarCob.Item("Ic_Sincronizado") IsNot Convert.DBNull Then
                        .IcSincronizado = CType(drCarCob.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If drCarCob.Item("Nm_CarCob") IsNot Convert.DBNull Then
                        .NmCarCob = CType(drCarCob.Item("Nm_CarCob"), String)
                    Else
                        .NmCarCob = String.Empty
                    End If

                    If drCarCob.Item("No_CheckSum") IsNot Convert.DBNull Then
                        .NoCheckSum = CType(drCarCob.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally

            If drCarCob IsNot Nothing Then
                drCarCob.Close()
            End If

        End Try

        Return CarCob
    End Function
#End Region

#Region "MANUTENCAO"

    ''' <summary>
    ''' Only items whose FoiAtualizado is True are written; the rest of the list is skipped.
    ''' </summary>
    Public Sub Salvar(ByRef CarCobBO As List(Of CarCobBO))

        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection is closed before the scope starts so that the reopen inside the scope
            ' enlists in the new transaction.
            Me.BDados.FecharConexao()

            ' RequiresNew starts a transaction separate from any ambient one the caller has. If
            ' any _salvar throws, Complete is never reached, and disposing the scope rolls back
            ' the items already written.
            Using scope = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each CarCob As CarCobBO In CarCobBO
                    If CarCob.FoiAtualizado Then
                        ' Binds the item to this connection so its write goes through the
                        ' connection enlisted in the scope.
                        CarCob.DefinirBDados(Me.BDados)
                        CarCob._salvar()
                    End If
                Next
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection reopened inside the scope, and also the one opened for the
            ' permission check if that check threw.
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the list overload, this saves the object without checking FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef CarCobBO As CarCobBO)
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()

            Using scope = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                CarCobBO.DefinirBDados(Me.BDados)
                CarCobBO._salvar()
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Needs the Incluir permission. It returns an unsaved CarCobBO bound to BDados; Finally closes
    ''' the connection after the return value is built, so the object gets a closed connection.
    ''' </summary>
    Public Function Novo() As CarCobBO
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New CarCobBO(Me.BDados)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Runs without a TransactionScope, on the same connection the permission check used. It
    ''' returns whatever Integer _incluir produces.
    ''' </summary>
    Public Function Incluir(ByRef CarCob As CarCobBO) As Integer

        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            CarCob.DefinirBDados(Me.BDados)
            Return CarCob._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Like Incluir, this writes directly on the permission-check connection with no
    ''' TransactionScope around _alterar.
    ''' </summary>
    Public Sub Alterar(ByRef CarCob As CarCobBO)

        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            CarCob.DefinirBDados(Me.BDados)
            CarCob._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list with no FoiAtualizado filter; all deletes share one new
    ''' transaction and are rolled back together if any fails.
    ''' </summary>
    Public Sub Excluir(ByRef CarCobBO As List(Of CarCobBO), Optional ByVal IcSincronizando As Boolean = False)

        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using scope = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each CarCob As CarCobBO In CarCobBO
                    CarCob.DefinirBDados(Me.BDados)
                    CarCob._excluir()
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
    ''' Single-object delete following the same close, scope, reopen and Complete order as the list
    ''' overload.
    ''' </summary>
    Public Sub Excluir(ByRef CarCobBO As CarCobBO, Optional ByVal IcSincronizando As Boolean = False)

        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()

            Using scope = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                CarCobBO.DefinirBDados(Me.BDados)
                CarCobBO._excluir()
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' The user is fetched anew on each call, so BDados must be open already. Each flag grants
    ''' access only when it equals the string "1". For example, "Alterar" with FlcCarCobA = "1"
    ''' gives True, and "0" or any other value gives False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim Retorno As Boolean = False

        Dim usuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                Retorno = usuario.FlcCarCobC = "1"
            Case "Incluir"
                Retorno = usuario.FlcCarCobI = "1"
            Case "Alterar"
                Retorno = usuario.FlcCarCobA = "1"
            Case "Excluir"
                Retorno = usuario.FlcCarCobE = "1"
            ' This name is never passed by the methods in this class; it returns True without
            ' reading any flag.
            Case "Impremir"
                Retorno = True
            Case Else
                ' An operation name that no Case handles throws here instead of returning False,
                ' so a misspelled name fails loudly rather than silently denying access.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return Retorno
    End Function

    Public Event AndamentoCarCob(ByVal DsAndamento As String)

End Class
