' Business-layer access to MotivoRejeicaoEDIBO records, with one pattern in every public method:
' open the shared BDados connection, run a permission check, then delegate reads to a DAL from
' FabricaDeDados and writes to the BO's own _salvar, _incluir, _alterar or _excluir. A Finally
' block closes the connection on both success and failure. The Friend _consultar and _obter
' variants skip opening and closing, so they only work when the caller already holds BDados open.
' Batch saves, batch deletes and single saves and deletes run inside a new TransactionScope. Every
' BO passed down is first bound to this instance's BDados through DefinirBDados.
Imports BriviLio.Valor.Comum
Imports System.Transactions
Imports System.Data.Common

Public Class MotivoRejeicaoEDIBP

#Region "Construtor Setter Getter"

    ''' <summary>
    ''' Keeps the caller's user so that _acessoPermitido can look up the user and group on every
    ''' call.
    ''' </summary>
    Sub New(ByVal UsuarioVO As UsuarioVO)
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Built by the factory once per instance, before the constructor body runs. Every method of
    ''' this instance shares this single object, so a method that closes it also closes it for any
    ''' method still using it.
    ''' </summary>
    Private _BDados As BancoDeDados = FabricaDeDados.BancoDeDadosBriviLio("")
    ''' <summary>
    ''' BDados = objeto de da classe BancoDeDados utilizada para realizar as operacoes com o Banco de Dados
    ''' </summary>
    ''' <value>Getter Setter</value>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Set only by the constructor and never changed; it is the key that _acessoPermitido passes to
    ''' Contexto._obterUsuario.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO
    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region

#Region "Metodos Publicos - Assinaturas do Padrão"

#Region "ToOverride"
    Public Event AndamentoMotivoRejeicaoEDI(ByVal DsAndamento As String)
    ''' <summary>
    '''  Consultar = Consulta dados da Classe 
    ''' </summary>
    ''' <param name="DsMotivoRejeicao">Data type : List/ByRef/String : .DsMotivoRejeicao</param>
    ''' <param name="IdMotivoRejeicao">Data type : List/ByRef/Int32 : .IdMotivoRejeicao</param>
    Public Function Consultar(Optional ByVal DsMotivoRejeicao As String = "" _
                             , Optional ByVal IdMotivoRejeicao As Integer = 0 _
                            ) As List(Of MotivoRejeicaoEDIBO)
        ' A new DAL is obtained on each call, so nothing from the DAL is kept between queries.
        Dim MotivoRejeicaoEDIDAL As IMotivoRejeicaoEDIDAL = FabricaDeDados.FabricarMotivoRejeicaoEDIDAL()
        Dim odr As DbDataReader = Nothing
        Dim lstMotivoRejeicaoEDIBO As New List(Of MotivoRejeicaoEDIBO)

        Try
            ' The connection must be open before the permission check, because _acessoPermitido
            ' reads the user and group through BDados.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The optional filters go to the DAL unchanged; the defaults "" and 0 are simply what
            ' it receives when the caller passes nothing.
            odr = MotivoRejeicaoEDIDAL._consultar(BDados, DsMotivoRejeicao, IdMotivoRejeicao)
            While odr.Read()
                ' Each row becomes a new BO bound to the same BDados. A NULL column maps to
                ' String.Empty or 0, so a row with NULL No_CheckSum yields NoCheckSum = 0.
                Dim MotivoRejeicaoEDIBO As New MotivoRejeicaoEDIBO(BDados)
                With MotivoRejeicaoEDIBO
                    If odr("DsMotivoRejeicao") IsNot DBNull.Value Then .DsMotivoRejeicao = CStr(odr("DsMotivoRejeicao")) Else .DsMotivoRejeicao = String.Empty
                    If odr("IdMotivoRejeicao") IsNot DBNull.Value Then .IdMotivoRejeicao = CInt(odr("IdMotivoRejeicao")) Else .IdMotivoRejeicao = 0
                    If odr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(odr("No_CheckSum")) Else .NoCheckSum = 0
                End With
                lstMotivoRejeicaoEDIBO.Add(MotivoRejeicaoEDIBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Finally runs after both a normal loop and an exception, so the connection and the
            ' reader are released either way.
            BDados.FecharConexao()
            If Not odr Is Nothing Then
                odr.Close()
            End If
        End Try
        ' When the query returns no rows, the result is an empty list, not Nothing.
        Return lstMotivoRejeicaoEDIBO
    End Function

    ''' <summary>
    ''' Obter = Retorna o Objeto conforme chave informada
    ''' </summary>
    Public Function Obter() As MotivoRejeicaoEDIBO
        Dim MotivoRejeicaoEDIDAL As IMotivoRejeicaoEDIDAL = FabricaDeDados.FabricarMotivoRejeicaoEDIDAL()
        Dim odr As DbDataReader = Nothing
        Dim MotivoRejeicaoEDIBO As MotivoRejeicaoEDIBO = Nothing

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' No key is passed here; the DAL alone decides which row comes back.
            odr = MotivoRejeicaoEDIDAL._obter(BDados)
            ' Only the first row is read, and any further rows are ignored. When there is no row,
            ' the method returns Nothing.
            If odr.Read Then
                MotivoRejeicaoEDIBO = New MotivoRejeicaoEDIBO(BDados)
                With MotivoRejeicaoEDIBO
                    If odr("DsMotivoRejeicao") IsNot DBNull.Value Then .DsMotivoRejeicao = CStr(odr("DsMotivoRejeicao")) Else .DsMotivoRejeicao = String.Empty
                    If odr("IdMotivoRejeicao") IsNot DBNull.Value Then .IdMotivoRejeicao = CInt(odr("IdMotivoRejeicao")) Else .IdMotivoRejeicao = 0
                    If odr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(odr("No_CheckSum")) Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not odr Is Nothing Then
                odr.Close()
            End If
        End Try
        Return MotivoRejeicaoEDIBO
    End Function

    ''' <summary>
    ''' Works the same as Consultar but never opens or closes BDados. The caller must open the
    ''' connection first, and it stays open afterwards, so this can run inside another operation's
    ''' connection.
    ''' </summary>
    Friend Function _consultar(Optional ByVal DsMotivoRejeicao As String = "" _
                             , Optional ByVal IdMotivoRejeicao As Integer = 0 _
                            ) As List(Of MotivoRejeicaoEDIBO)
        Dim MotivoRejeicaoEDIDAL As IMotivoRejeicaoEDIDAL = FabricaDeDados.FabricarMotivoRejeicaoEDIDAL()
        Dim odr As DbDataReader = Nothing
        Dim lstMotivoRejeicaoEDIBO As New List(Of MotivoRejeicaoEDIBO)

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            odr = MotivoRejeicaoEDIDAL._consultar(BDados, DsMotivoRejeicao, IdMotivoRejeicao)
            While odr.Read()
                Dim MotivoRejeicaoEDIBO As New MotivoRejeicaoEDIBO(BDados)
                With MotivoRejeicaoEDIBO
                    If odr("DsMotivoRejeicao") IsNot DBNull.Value Then .DsMotivoRejeicao = CStr(odr("DsMotivoRejeicao")) Else .DsMotivoRejeicao = String.Empty
                    If odr("IdMotivoRejeicao") IsNot DBNull.Value Then .IdMotivoRejeicao = CInt(odr("IdMotivoRejeicao")) Else .IdMotivoRejeicao = 0
                    If odr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(odr("No_CheckSum")) Else .NoCheckSum = 0
                End With
                lstMotivoRejeicaoEDIBO.Add(MotivoRejeicaoEDIBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection is left as the caller had it.
            If Not odr Is Nothing Then
                odr.Close()
            End If
        End Try
        Return lstMotivoRejeicaoEDIBO
    End Function

    ''' <summary>
    ''' The Friend counterpart of Obter: it needs an already-open BDados, leaves it open, and
    ''' returns Nothing when no row exists.
    ''' </summary>
    Friend Function _obter() As MotivoRejeicaoEDIBO
        Dim MotivoRejeicaoEDIDAL As IMotivoRejeicaoEDIDAL = FabricaDeDados.FabricarMotivoRejeicaoEDIDAL()
        Dim odr As DbDataReader = Nothing
        Dim MotivoRejeicaoEDIBO As MotivoRejeicaoEDIBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            odr = MotivoRejeicaoEDIDAL._obter(BDados)
            If odr.Read Then
                MotivoRejeicaoEDIBO = New MotivoRejeicaoEDIBO(BDados)
                With MotivoRejeicaoEDIBO
                    If odr("DsMotivoRejeicao") IsNot DBNull.Value Then .DsMotivoRejeicao = CStr(odr("DsMotivoRejeicao")) Else .DsMotivoRejeicao = String.Empty
                    If odr("IdMotivoRejeicao") IsNot DBNull.Value Then .IdMotivoRejeicao = CInt(odr("IdMotivoRejeicao")) Else .IdMotivoRejeicao = 0
                    If odr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(odr("No_CheckSum")) Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not odr Is Nothing Then
                odr.Close()
            End If
        End Try
        Return MotivoRejeicaoEDIBO
    End Function
    ''' <summary>
    '''  Salvar = Salva o objeto 
    ''' </summary>
    ''' <param name="MotivoRejeicaoEDIBO">Data type : List/ByRef/MotivoRejeicaoEDIBO</param>
    Public Sub Salvar(ByRef MotivoRejeicaoEDIBO As List(Of MotivoRejeicaoEDIBO))
        Try
            ' The connection is opened only for the permission check and closed again before the
            ' transaction. This way the connection used for writing is opened inside the
            ' TransactionScope.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            ' RequiresNew starts a transaction of its own, separate from any ambient transaction
            ' the caller may have.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each Objeto As MotivoRejeicaoEDIBO In MotivoRejeicaoEDIBO
                    ' Objects whose FoiAtualizado is False are skipped and cause no database work.
                    If Objeto.FoiAtualizado Then
                        Objeto.DefinirBDados(BDados)
                        Objeto._salvar()
                    End If
                Next
                ' Complete is reached only after every _salvar succeeds. If any of them throws,
                ' Complete is skipped and disposing the scope rolls back the writes already made.
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    '''  Salvar = Salva o objeto 
    ''' </summary>
    ''' <param name="MotivoRejeicaoEDIBO">Data type : ByRef/MotivoRejeicaoEDIBO</param>
    Public Sub Salvar(ByRef MotivoRejeicaoEDIBO As MotivoRejeicaoEDIBO)
        ' Same sequence as the list overload, but the single object is saved without checking
        ' FoiAtualizado.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                MotivoRejeicaoEDIBO.DefinirBDados(BDados)
                MotivoRejeicaoEDIBO._salvar()
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Novo = Cria um Objeto Vazio
    ''' </summary>
    Public Function Novo() As MotivoRejeicaoEDIBO
        ' The connection is opened only for the permission check. The returned BO is bound to
        ' BDados, which Finally closes before the caller receives the object.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' Returning from inside Try still runs Finally, so the connection is closed after the
            ' BO is created.
            Return New MotivoRejeicaoEDIBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Incluir = Insere a Classe
    ''' </summary>
    Public Function Incluir(ByRef MotivoRejeicaoEDI As MotivoRejeicaoEDIBO) As Integer
        ' Unlike Salvar and Excluir, this runs without a TransactionScope. The Integer comes
        ' straight from the BO's _incluir.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            MotivoRejeicaoEDI.DefinirBDados(BDados)
            Return MotivoRejeicaoEDI._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Checked against "Alterar" and run on the plain connection without a TransactionScope,
    ''' delegating to the BO's _alterar.
    ''' </summary>
    Public Sub Alterar(ByRef MotivoRejeicaoEDI As MotivoRejeicaoEDIBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            MotivoRejeicaoEDI.DefinirBDados(BDados)
            MotivoRejeicaoEDI._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Excluir = Exclui o Objeto
    '''   Data type :IcSincronizando/ByVal/Boolean
    ''' </summary>
    Public Sub Excluir(ByRef MotivoRejeicaoEDIBO As List(Of MotivoRejeicaoEDIBO), Optional ByVal IcSincronizando As Boolean = False)
        ' Follows the same close-then-reopen-inside-the-scope order as Salvar. Every object in the
        ' list is deleted, with no FoiAtualizado filter, and the deletes commit together only if
        ' all succeed.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each Objeto As MotivoRejeicaoEDIBO In MotivoRejeicaoEDIBO
                    Objeto.DefinirBDados(BDados)
                    Objeto._excluir()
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
    ''' The single-object delete uses the same transactional sequence as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef MotivoRejeicaoEDIBO As MotivoRejeicaoEDIBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                MotivoRejeicaoEDIBO.DefinirBDados(BDados)
                MotivoRejeicaoEDIBO._excluir()
                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


#End Region

#End Region

#Region "Metodos Privados"

    ''' <summary>
    ''' Loads the user and group through BDados, so an open connection is required first. The result
    ''' depends only on dsMetodo: each of the five listed names returns True and any other name
    ''' throws. For example, "Imprimir" is allowed, while "Exportar" raises ErroGenericoException.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        ' False is the starting value of the function result, and only a matching Case changes it.
        _acessoPermitido = False
        Dim Usuario As UsuarioBO = Contexto._obterUsuario(BDados, _usuarioVO)
        Dim GrupoUsuario As GrupoUsuarioBO = Contexto._obterGrupoUsuario(BDados, Usuario.IdGrupoUsuario)
        Select Case dsMetodo
            Case "Consultar"
                _acessoPermitido = True
            Case "Incluir"
                _acessoPermitido = True
            Case "Alterar"
                _acessoPermitido = True
            Case "Excluir"
                _acessoPermitido = True
            Case "Imprimir"
                _acessoPermitido = True
            Case Else
                ' The message embeds the requested method name, so the caller can see which check
                ' failed.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
    End Function

#End Region

End Class
