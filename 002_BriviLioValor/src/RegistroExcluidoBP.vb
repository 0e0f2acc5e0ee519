''' <summary>
''' Gives business-layer access to deleted-record entries, with each entry carried as a
''' RegistroExcluidoBO: reading them through an IRegistroExcluidoDAL from FabricaDeDados and handing
''' writes back to each object's own _salvar, _incluir, _alterar or _excluir. All members share one
''' BancoDeDados held in _BDados, plus the UsuarioVO passed at construction. Public methods open
''' that connection, run the _acessoPermitido check, do the work and close the connection in
''' Finally. Friend variants skip the open and close, so the caller must already hold an open
''' connection. Batch saves and deletes reopen the connection inside a new TransactionScope so the
''' whole batch commits or rolls back together.
''' </summary>
Public Class RegistroExcluidoBP

#Region " Declarações "

    ''' <summary>
    ''' Connection shared by every query and handed to each RegistroExcluidoBO through its
    ''' constructor or DefinirBDados, so all objects work on the same BancoDeDados.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO
    Public Event AndamentoRegistroExcluido(ByVal DsAndamento As String)

#End Region

#Region " Construtores "

    Public Sub New()
        ' Construction without a module is rejected outright, so every usable instance has been
        ' given a module and a user.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe RegistroExcluidoBP sem informar o módulo do Sistema")
    End Sub

    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        ' Each listed module builds its own BancoDeDados with an empty second argument. A module
        ' value not listed here leaves _BDados as Nothing, and the module is not stored anywhere
        ' else.
        Select Case NoModuloSistema
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Dicionario
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Dicionario, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Visas
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Visas, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Auxiliar
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Auxiliar, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.WebService
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.WebService, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ACBR_ERP
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ACBR_ERP, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Emite_NFSE_ImplantaA
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Emite_NFSE_ImplantaA, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Emite_NFSE_LibreDigital
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Emite_NFSE_LibreDigital, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Emite_NFSE_Governa
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Emite_NFSE_Governa, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Emite_NFSE_ThemaSoft
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Emite_NFSE_ThemaSoft, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Emite_NFSE_ActonProjetos
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Emite_NFSE_ActonProjetos, "")
        End Select
        ' The user is kept for _acessoPermitido, which resolves it through Contexto against the
        ' same BancoDeDados on every check.
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Shares a BancoDeDados the caller already owns instead of creating one. This is how the
    ''' Friend _consultar and _obter methods get a connection whose opening and closing are managed
    ''' by the caller.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "Propriedades"

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

#Region "Métodos Friend/Public"

    ''' <summary>
    ''' Obtem todos os registros na Classe Registro Excluido
    ''' </summary>
    ''' <returns> List(Of RegistroExcluidoBO)</returns>
    Public Function Consultar() As List(Of RegistroExcluidoBO)
        ' The DAL implementation is chosen by FabricaDeDados on each call; this method only
        ' depends on the IRegistroExcluidoDAL contract returning a reader with the four columns
        ' mapped below.
        Dim RegistroExcluidoDAL As IRegistroExcluidoDAL = FabricaDeDados.FabricarRegistroExcluidoDAL
        Dim RegistroExcluido As RegistroExcluidoBO
        Dim drRegistroExcluido As System.Data.Common.DbDataReader = Nothing
        Dim RegistroExcluidoBO As New List(Of RegistroExcluidoBO)
        Try
            ' The connection is opened before the permission check, because that check passes
            ' BDados to Contexto._obterUsuario.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            drRegistroExcluido = RegistroExcluidoDAL._consultar(BDados)
            ' Every row becomes one RegistroExcluidoBO bound to BDados; when the reader has no
            ' rows the method returns an empty list, never Nothing.
            While drRegistroExcluido.Read
                RegistroExcluido = New RegistroExcluidoBO(BDados)
                With RegistroExcluido
                    ' Database NULLs are mapped to neutral values instead of raising a cast error:
                    ' empty string for text, Date.MinValue for the exclusion date and 0 for the
                    ' checksum. For example, a row whose Nm_Tabela is NULL yields NmTabela = "".
                    If Not drRegistroExcluido.Item("Ds_Cd") Is System.DBNull.Value Then
                        .DsCd = CType(drRegistroExcluido.Item("Ds_Cd"), String)
                    Else
                        .DsCd = String.Empty
                    End If
                    If Not drRegistroExcluido.Item("Dt_ExclusaoRegistro") Is System.DBNull.Value Then
                        .DtExclusaoRegistro = CType(drRegistroExcluido.Item("Dt_ExclusaoRegistro"), Date)
                    Else
                        .DtExclusaoRegistro = Date.MinValue
                    End If
                    If Not drRegistroExcluido.Item("Nm_Tabela") Is System.DBNull.Value Then
                        .NmTabela = CType(drRegistroExcluido.Item("Nm_Tabela"), String)
                    Else
                        .NmTabela = String.Empty
                    End If
                    If Not drRegistroExcluido.Item("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = CType(drRegistroExcluido.Item("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                RegistroExcluidoBO.Add(RegistroExcluido)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure alike, so the connection is closed even when the
            ' permission check or a cast throws; the reader is closed only if the DAL call got far
            ' enough to return one.
            BDados.FecharConexao()
            If drRegistroExcluido IsNot Nothing Then
                drRegistroExcluido.Close()
            End If
        End Try
        ' Returns the list built so far; an exception in the loop never reaches this line because
        ' the Catch rethrows.
        Consultar = RegistroExcluidoBO
    End Function

    ''' <summary>
    ''' Obtem um registro na Classe Registro Excluido
    ''' </summary>
    ''' <returns>RegistroExcluidoBO</returns>
    Public Function Obter() As RegistroExcluidoBO
        Dim RegistroExcluidoDAL As IRegistroExcluidoDAL = FabricaDeDados.FabricarRegistroExcluidoDAL
        Dim RegistroExcluido As RegistroExcluidoBO
        Dim drRegistroExcluido As System.Data.Common.DbDataReader = Nothing
        Dim RegistroExcluidoBO As RegistroExcluidoBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Same column mapping as Consultar, but only the first row of the reader is used; any
            ' further rows are ignored.
            drRegistroExcluido = RegistroExcluidoDAL._obter(BDados)
            If drRegistroExcluido.Read Then
                RegistroExcluido = New RegistroExcluidoBO(BDados)
                With RegistroExcluido
                    If Not drRegistroExcluido.Item("Ds_Cd") Is System.DBNull.Value Then
                        .DsCd = CType(drRegistroExcluido.Item("Ds_Cd"), String)
                    Else
                        .DsCd = String.Empty
                    End If
                    If Not drRegistroExcluido.Item("Dt_ExclusaoRegistro") Is System.DBNull.Value Then
                        .DtExclusaoRegistro = CType(drRegistroExcluido.Item("Dt_ExclusaoRegistro"), Date)
                    Else
                        .DtExclusaoRegistro = Date.MinValue
                    End If
                    If Not drRegistroExcluido.Item("Nm_Tabela") Is System.DBNull.Value Then
                        .NmTabela = CType(drRegistroExcluido.Item("Nm_Tabela"), String)
                    Else
                        .NmTabela = String.Empty
                    End If
                    If Not drRegistroExcluido.Item("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = CType(drRegistroExcluido.Item("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' Stays Nothing when the reader returns no row, so callers of Obter must test for
                ' Nothing before using the result.
                RegistroExcluidoBO = RegistroExcluido
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If drRegistroExcluido IsNot Nothing Then
                drRegistroExcluido.Close()
            End If
        End Try
        Obter = RegistroExcluidoBO
    End Function

    ''' <summary>
    ''' Obtem todos os registros na Classe Registro Excluido
    ''' </summary>
    ''' <returns> List(Of RegistroExcluidoBO)</returns>
    Friend Function _consultar() As List(Of RegistroExcluidoBO)
        ' Friend counterpart of Consultar for callers that already hold an open connection through
        ' the Friend constructor; it neither opens nor closes BDados.
        Dim RegistroExcluidoDAL As IRegistroExcluidoDAL = FabricaDeDados.FabricarRegistroExcluidoDAL
        Dim RegistroExcluido As RegistroExcluidoBO
        Dim drRegistroExcluido As System.Data.Common.DbDataReader = Nothing
        Dim RegistroExcluidoBO As New List(Of RegistroExcluidoBO)
        Try
            ' The permission check still runs here and resolves the user on the caller's
            ' connection, which must therefore already be open.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            drRegistroExcluido = RegistroExcluidoDAL._consultar(BDados)
            While drRegistroExcluido.Read
                RegistroExcluido = New RegistroExcluidoBO(BDados)
                With RegistroExcluido
                    If Not drRegistroExcluido.Item("Ds_Cd") Is System.DBNull.Value Then
                        .DsCd = CType(drRegistroExcluido.Item("Ds_Cd"), String)
                    Else
                        .DsCd = String.Empty
                    End If
                    If Not drRegistroExcluido.Item("Dt_ExclusaoRegistro") Is System.DBNull.Value Then
                        .DtExclusaoRegistro = CType(drRegistroExcluido.Item("Dt_ExclusaoRegistro"), Date)
                    Else
                        .DtExclusaoRegistro = Date.MinValue
                    End If
                    If Not drRegistroExcluido.Item("Nm_Tabela") Is System.DBNull.Value Then
                        .NmTabela = CType(drRegistroExcluido.Item("Nm_Tabela"), String)
                    Else
                        .NmTabela = String.Empty
                    End If
                    If Not drRegistroExcluido.Item("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = CType(drRegistroExcluido.Item("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                RegistroExcluidoBO.Add(RegistroExcluido)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection stays open for the calling code that owns
            ' it.
            If drRegistroExcluido IsNot Nothing Then
                drRegistroExcluido.Close()
            End If
        End Try
        _consultar = RegistroExcluidoBO
    End Function

    ''' <summary>
    ''' Obtem um registro na Classe Registro Excluido
    ''' </summary>
    ''' <returns>RegistroExcluidoBO</returns>
    Friend Function _obter() As RegistroExcluidoBO
        ' Friend counterpart of Obter: first row only, Nothing when empty, and the open connection
        ' is left in the caller's hands.
        Dim RegistroExcluidoDAL As IRegistroExcluidoDAL = FabricaDeDados.FabricarRegistroExcluidoDAL
        Dim RegistroExcluido As RegistroExcluidoBO
        Dim drRegistroExcluido As System.Data.Common.DbDataReader = Nothing
        Dim RegistroExcluidoBO As RegistroExcluidoBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            drRegistroExcluido = RegistroExcluidoDAL._obter(BDados)
            If drRegistroExcluido.Read Then
                RegistroExcluido = New RegistroExcluidoBO(BDados)
                With RegistroExcluido
                    If Not drRegistroExcluido.Item("Ds_Cd") Is System.DBNull.Value Then
                        .DsCd = CType(drRegistroExcluido.Item("Ds_Cd"), String)
                    Else
                        .DsCd = String.Empty
                    End If
                    If Not drRegistroExcluido.Item("Dt_ExclusaoRegistro") Is System.DBNull.Value Then
                        .DtExclusaoRegistro = CType(drRegistroExcluido.Item("Dt_ExclusaoRegistro"), Date)
                    Else
                        .DtExclusaoRegistro = Date.MinValue
                    End If
                    If Not drRegistroExcluido.Item("Nm_Tabela") Is System.DBNull.Value Then
                        .NmTabela = CType(drRegistroExcluido.Item("Nm_Tabela"), String)
                    Else
                        .NmTabela = String.Empty
                    End If
                    If Not drRegistroExcluido.Item("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = CType(drRegistroExcluido.Item("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                RegistroExcluidoBO = RegistroExcluido
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If drRegistroExcluido IsNot Nothing Then
                drRegistroExcluido.Close()
            End If
        End Try
        _obter = RegistroExcluidoBO
    End Function

    ''' <summary>
    ''' Salva uma coleção de Registro Excluido
    ''' </summary>
    ''' <param name="RegistroExcluidoBO">Coleção de Registro Excluido a ser salvos</param>
    Public Sub Salvar(ByRef RegistroExcluidoBO As List(Of RegistroExcluidoBO))
        Try
            ' This first open exists only for the permission check; it is closed again straight
            ' after, so the transactional work below starts on a fresh connection.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            ' RequiresNew starts an independent transaction even if the caller is already inside
            ' one. Opening the connection inside the scope lets it enlist in that transaction, so
            ' all saves in the loop commit or roll back together.
            Using scope As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each item As RegistroExcluidoBO In RegistroExcluidoBO
                    ' Only objects flagged by FoiAtualizado are written; unchanged items are
                    ' skipped without touching the database. An empty list simply commits an empty
                    ' transaction.
                    If item.FoiAtualizado Then
                        ' Each item is rebound to this instance's connection before saving, so
                        ' objects created under another BancoDeDados still write through the one
                        ' enlisted in the scope.
                        item.DefinirBDados(BDados)
                        item._salvar()
                    End If
                Next
                ' If any _salvar throws before this call, disposing the scope without Complete
                ' rolls back every save already made in the loop.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Salva um Registro Excluido
    ''' </summary>
    ''' <param name="RegistroExcluidoBO">Objeto do Registro Excluido a ser salvo</param>
    Public Sub Salvar(ByRef RegistroExcluidoBO As RegistroExcluidoBO)
        ' Single-object form of Salvar: the same open, check, close and reopen-in-scope order, but
        ' _salvar is called without testing FoiAtualizado.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using scope As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                RegistroExcluidoBO.DefinirBDados(BDados)
                RegistroExcluidoBO._salvar()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Cria um novo objeto de Registro Excluido associado a a conexão
    ''' </summary>
    ''' <remarks>
    ''' Este método não persiste o objeto no banco de dados, para persistencia deve utilizar os métodos Incluir ou Alterar
    ''' </remarks>
    Public Function Novo() As RegistroExcluidoBO
        Try
            ' The connection is opened only to run the permission check; the returned object is
            ' bound to BDados, but the connection is already closed again when the caller receives
            ' it.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' Returning inside Try still runs Finally, so FecharConexao executes after the object
            ' is created.
            Return New RegistroExcluidoBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Incluir um Registro Excluido
    ''' </summary>
    ''' <param name="RegistroExcluido">Objeto de Registro Excluido a ser incluído</param>
    ''' <returns>Inteiro</returns>
    Public Function Incluir(ByRef RegistroExcluido As RegistroExcluidoBO) As Integer
        ' Unlike Salvar and Excluir, inclusion runs on the plain connection without a
        ' TransactionScope, so it depends on whatever transaction handling _incluir itself does.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            RegistroExcluido.DefinirBDados(BDados)
            ' The Integer returned is whatever RegistroExcluidoBO._incluir produces; it is passed
            ' through unchanged.
            Return RegistroExcluido._incluir
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Alterar um Registro Excluido
    ''' </summary>
    ''' <param name="RegistroExcluido">Objeto de Registro Excluido a ser alterado</param>
    Public Sub Alterar(ByRef RegistroExcluido As RegistroExcluidoBO)
        ' Alteration, like inclusion, runs without a TransactionScope and rebinds the object to
        ' this instance's connection before calling _alterar.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            RegistroExcluido.DefinirBDados(BDados)
            RegistroExcluido._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exclui uma coleção de Registro Excluido
    ''' </summary>
    ''' <param name="RegistroExcluidoBO">Coleção de Registro Excluido a ser excluída</param>
    Public Sub Excluir(ByRef RegistroExcluidoBO As List(Of RegistroExcluidoBO), Optional ByVal IcSincronizando As Boolean = False)
        ' IcSincronizando is accepted but not read by this method; the batch is deleted item by
        ' item inside one new transaction.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using scope As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Every item is deleted without any filtering. If _excluir throws for one item,
                ' the scope is disposed without Complete and the earlier deletions in the batch
                ' are rolled back too.
                For Each item As RegistroExcluidoBO In RegistroExcluidoBO
                    item.DefinirBDados(BDados)
                    item._excluir()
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
    ''' Exclui um Registro Excluido
    ''' </summary>
    ''' <param name="RegistroExcluidoBO">Registro Excluido a ser excluído</param>
    Public Sub Excluir(ByRef RegistroExcluidoBO As RegistroExcluidoBO, Optional ByVal IcSincronizando As Boolean = False)
        ' Single-object deletion uses the same open, check, close and reopen-in-scope order as the
        ' batch form, so even one deletion runs in its own new transaction.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using scope As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                RegistroExcluidoBO.DefinirBDados(BDados)
                RegistroExcluidoBO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region " Métodos Privados "

    ''' <summary>
    ''' Takes the operation name that callers pass as a literal. Each of the five recognised names,
    ''' "Consultar", "Incluir", "Alterar", "Excluir" and "Impremir", yields True. Any other string,
    ''' including a different spelling, throws ErroGenericoException instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim IcAcessoPermitido As Boolean = False
        ' The user is resolved through Contexto using the stored UsuarioVO and this instance's
        ' BDados, which is why every public caller opens the connection before calling this check.
        Dim USRNeg As UsuarioBO = Contexto._obterUsuario(usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                IcAcessoPermitido = True
            Case "Incluir"
                IcAcessoPermitido = True
            Case "Alterar"
                IcAcessoPermitido = True
            Case "Excluir"
                IcAcessoPermitido = True
            Case "Impremir"
                IcAcessoPermitido = True
            Case Else
                ' The message joins the method name and the support hint into one format argument.
                ' For example, "Imprimir" produces "O usuário não tem permissão para modulo  :
                ' Imprimir procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return IcAcessoPermitido
    End Function

#End Region

End Class
