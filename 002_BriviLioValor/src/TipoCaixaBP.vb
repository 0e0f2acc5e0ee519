''' <summary>
''' Reads and writes TipoCaixaBO records for one BancoDeDados and the calling user's UsuarioVO. Each
''' public method follows the same pattern: it opens the connection, checks the operation through
''' _acessoPermitido, does its work and closes the connection in Finally. Reads go through the
''' ITipoCaixaDAL that FabricaDeDados builds and turn reader rows into TipoCaixaBO objects. Writes
''' hand the shared BancoDeDados to each object through DefinirBDados and call that object's own
''' _salvar, _incluir, _alterar or _excluir. The Friend _consultar and _obter skip opening and
''' closing, so the caller must already hold an open connection on the same BancoDeDados.
''' </summary>
Public Class TipoCaixaBP

    ''' <summary>
    ''' Database handle that every method opens and closes. It is also passed to each TipoCaixaBO
    ''' this class creates, reads or writes, so those objects work on the same connection.
    ''' </summary>
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' User whose record Contexto._obterUsuario loads on every access check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property


    ''' <summary>
    ''' Building the class without a module always throws ContrutorBPSemModuloException, so every
    ''' instance must come from one of the other two constructors.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TipoCaixaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed ModuloSistema gets its own BancoDeDados, built with that module and an empty
    ''' second argument. A module value not named in the Select leaves _BDados as Nothing.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.SGEPetros
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SGEPetros, "")
            Case Comum.Enumerador.ModuloSistema.SGLProdutos
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SGLProdutos, "")
            Case Comum.Enumerador.ModuloSistema.SGCPessoas
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SGCPessoas, "")
            Case Comum.Enumerador.ModuloSistema.SAFinanceiro
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SAFinanceiro, "")
            Case Comum.Enumerador.ModuloSistema.SAContas
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SAContas, "")
            Case Comum.Enumerador.ModuloSistema.SGWPos
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SGWPos, "")
            Case Comum.Enumerador.ModuloSistema.ACBankInterno
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ACBankInterno, "")
            Case Comum.Enumerador.ModuloSistema.SGFAtivos
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SGFAtivos, "")
            Case Comum.Enumerador.ModuloSistema.SGPProdutos
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SGPProdutos, "")
            Case Comum.Enumerador.ModuloSistema.SALogistica
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SALogistica, "")
            Case Comum.Enumerador.ModuloSistema.SAEnergia
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SAEnergia, "")
        End Select

        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already holds instead of building one, so this class and
    ''' the caller work on the same connection object.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

#Region " -- Métodos de Acesso A Dados -- "

    ''' <summary>
    ''' Returns an empty list, never Nothing, when the reader yields no rows. CdTipoCaixa defaults
    ''' to 0 and is passed to the DAL unchanged.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdTipoCaixa As Byte = 0) As List(Of TipoCaixaBO)
        Dim objDAO As ITipoCaixaDAL = FabricaDeDados.FabricarTipoCaixaDAL()
        Dim DtResultado As System.Data.Common.DbDataReader = Nothing

        Dim ListaDeTipoCaixaBO As New List(Of TipoCaixaBO)

        Try
            ' The connection is opened before the access check because _acessoPermitido loads the
            ' user through Contexto using this same BancoDeDados.
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            DtResultado = objDAO._consultar(Me.BDados, CdTipoCaixa)

            Dim ObjBO As TipoCaixaBO

            While DtResultado.Read

                ' Every object built from a row carries the same BancoDeDados, so later saves
                ' through it use this connection.
                ObjBO = New TipoCaixaBO(Me.BDados)

                With ObjBO

                    ' DBNull becomes a default value: 0 for Cd_TipoCaixa and No_CheckSum, Nothing
                    ' for Ic_Sincronizado and String.Empty for Nm_TipoCaixa. For example, a row
                    ' with a null name and code 3 yields CdTipoCaixa 3 and an empty NmTipoCaixa.
                    If Not DtResultado("Cd_TipoCaixa") Is System.DBNull.Value Then .CdTipoCaixa = DtResultado("Cd_TipoCaixa") Else .CdTipoCaixa = 0
                    If Not DtResultado("Ic_Sincronizado") Is System.DBNull.Value Then .IcSincronizado = DtResultado("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If Not DtResultado("Nm_TipoCaixa") Is System.DBNull.Value Then .NmTipoCaixa = DtResultado("Nm_TipoCaixa") Else .NmTipoCaixa = String.Empty
                    If Not DtResultado("No_CheckSum") Is System.DBNull.Value Then .NoCheckSum = DtResultado("No_CheckSum") Else .NoCheckSum = 0
                End With

                ListaDeTipoCaixaBO.Add(ObjBO)
            End While
        Catch objEx As Exception
            Throw objEx
        Finally
            ' Runs on success and on error alike. It closes the connection first and then the
            ' reader, if the DAL returned one.
            Me.BDados.FecharConexao()

            If Not DtResultado Is Nothing Then DtResultado.Close()
        End Try

        Return ListaDeTipoCaixaBO
    End Function

    ''' <summary>
    ''' A code of 0 is rejected before any database work, so 0 never acts as a lookup key. Only the
    ''' first row is read, and the method returns Nothing when there is no row.
    ''' </summary>
    Public Function Obter(ByRef CdTipoCaixa As Byte) As TipoCaixaBO
        If CdTipoCaixa = 0 Then
            Throw New Exception("Erro na consulta da TipoCaixa, não foi informado o código para pesquisa")
        End If

        Dim objDAO As ITipoCaixaDAL = FabricaDeDados.FabricarTipoCaixaDAL()
        Dim DtResultado As System.Data.Common.DbDataReader

        Dim objTipoCaixaBO As TipoCaixaBO = Nothing

        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            DtResultado = objDAO._obter(Me.BDados, CdTipoCaixa)

            If DtResultado.Read Then

                Dim objBO As New TipoCaixaBO(Me.BDados)

                With objBO
                    If Not DtResultado("Cd_TipoCaixa") Is System.DBNull.Value Then .CdTipoCaixa = DtResultado("Cd_TipoCaixa") Else .CdTipoCaixa = 0
                    If Not DtResultado("Ic_Sincronizado") Is System.DBNull.Value Then .IcSincronizado = DtResultado("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If Not DtResultado("Nm_TipoCaixa") Is System.DBNull.Value Then .NmTipoCaixa = DtResultado("Nm_TipoCaixa") Else .NmTipoCaixa = String.Empty
                    If Not DtResultado("No_CheckSum") Is System.DBNull.Value Then .NoCheckSum = DtResultado("No_CheckSum") Else .NoCheckSum = 0
                End With

                objTipoCaixaBO = objBO
            End If
        Catch objEx As Exception
            Throw objEx
        Finally
            Me.BDados.FecharConexao()
            If Not DtResultado Is Nothing Then DtResultado.Close()
        End Try

        Return objTipoCaixaBO
    End Function

    ''' <summary>
    ''' Same row mapping as Consultar, but it never opens or closes the connection. The caller must
    ''' have BDados open, and only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdTipoCaixa As Byte = 0) As List(Of TipoCaixaBO)
        Dim objDAO As ITipoCaixaDAL = FabricaDeDados.FabricarTipoCaixaDAL()
        Dim DtResultado As System.Data.Common.DbDataReader = Nothing

        Dim ListaDeTipoCaixaBO As New List(Of TipoCaixaBO)

        Try
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            DtResultado = objDAO._consultar(Me.BDados, CdTipoCaixa)

            Dim ObjBO As TipoCaixaBO

            While DtResultado.Read

                ObjBO = New TipoCaixaBO(Me.BDados)

                With ObjBO
                    If Not DtResultado("Cd_TipoCaixa") Is System.DBNull.Value Then .CdTipoCaixa = DtResultado("Cd_TipoCaixa") Else .CdTipoCaixa = 0
                    If Not DtResultado("Ic_Sincronizado") Is System.DBNull.Value Then .IcSincronizado = DtResultado("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If Not DtResultado("Nm_TipoCaixa") Is System.DBNull.Value Then .NmTipoCaixa = DtResultado("Nm_TipoCaixa") Else .NmTipoCaixa = String.Empty
                    If Not DtResultado("No_CheckSum") Is System.DBNull.Value Then .NoCheckSum = DtResultado("No_CheckSum") Else .NoCheckSum = 0
                End With

                ListaDeTipoCaixaBO.Add(ObjBO)
            End While
        Catch objEx As Exception
            Throw objEx
        Finally
            If Not DtResultado Is Nothing Then DtResultado.Close()
        End Try

        Return ListaDeTipoCaixaBO
    End Function

    ''' <summary>
    ''' Counterpart of Obter for callers that already manage the connection. It applies the same
    ''' zero-code rejection and the same Nothing-when-missing result.
    ''' </summary>
    Friend Function _obter(ByRef CdTipoCaixa As Byte) As TipoCaixaBO
        If CdTipoCaixa = 0 Then
            Throw New Exception("Erro na consulta da TipoCaixa, não foi informado o código para pesquisa")
        End If

        Dim objDAO As ITipoCaixaDAL = FabricaDeDados.FabricarTipoCaixaDAL()
        Dim DtResultado As System.Data.Common.DbDataReader

        Dim objTipoCaixaBO As TipoCaixaBO = Nothing

        Try
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            DtResultado = objDAO._obter(Me.BDados, CdTipoCaixa)

            If DtResultado.Read Then
                Dim objBO As New TipoCaixaBO(Me.BDados)

                With objBO
                    If Not DtResultado("Cd_TipoCaixa") Is System.DBNull.Value Then .CdTipoCaixa = DtResultado("Cd_TipoCaixa") Else .CdTipoCaixa = 0
                    If Not DtResultado("Ic_Sincronizado") Is System.DBNull.Value Then .IcSincronizado = DtResultado("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If Not DtResultado("Nm_TipoCaixa") Is System.DBNull.Value Then .NmTipoCaixa = DtResultado("Nm_TipoCaixa") Else .NmTipoCaixa = String.Empty
                    If Not DtResultado("No_CheckSum") Is System.DBNull.Value Then .NoCheckSum = DtResultado("No_CheckSum") Else .NoCheckSum = 0
                End With

                objTipoCaixaBO = objBO
            End If
        Catch objEx As Exception
            Throw objEx
        Finally
            If Not DtResultado Is Nothing Then DtResultado.Close()
        End Try

        Return objTipoCaixaBO
    End Function

    ''' <summary>
    ''' The access check uses a connection that is then closed, so the connection is opened again
    ''' inside the scope. A provider that supports automatic enlistment then joins the new
    ''' transaction.
    ''' </summary>
    Public Sub Salvar(ByRef TipoCaixaBO As List(Of TipoCaixaBO))
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            Me.BDados.FecharConexao()

            ' RequiresNew always starts a separate transaction, independent of any ambient one the
            ' caller has.
            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                For Each ObjBO As TipoCaixaBO In TipoCaixaBO
                    ' Objects whose FoiAtualizado is False are skipped. For example, with three
                    ' objects of which one changed, only one _salvar call runs.
                    If Not ObjBO.FoiAtualizado Then
                        Continue For
                    End If

                    ObjBO.DefinirBDados(Me.BDados)
                    ObjBO._salvar()
                Next

                ' Complete is reached only if every _salvar returns normally. An exception leaves
                ' the scope uncompleted, and disposing it rolls back all the writes in the batch.
                ts.Complete()
            End Using

        Catch objEx As Exception
            Throw objEx
        Finally
            ' Closes the connection opened inside the scope, whether the batch committed or
            ' failed.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the list version, this one does not check FoiAtualizado; the object is always saved
    ''' within its own new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef TipoCaixaBO As TipoCaixaBO)
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            Me.BDados.FecharConexao()

            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                TipoCaixaBO.DefinirBDados(Me.BDados)
                TipoCaixaBO._salvar()

                ts.Complete()
            End Using
        Catch objEx As Exception
            Throw objEx
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Requires the "Alterar" permission and returns an unsaved object bound to BDados. The Finally
    ''' still closes the connection after the Return.
    ''' </summary>
    Public Function Novo() As TipoCaixaBO
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            Return New TipoCaixaBO(Me.BDados)
        Catch objEx As Exception
            Throw objEx
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever Integer _incluir produces. This runs on the plain connection, without the
    ''' TransactionScope that Salvar and Excluir use.
    ''' </summary>
    Public Function Incluir(ByRef TipoCaixa As TipoCaixaBO) As Integer
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

            TipoCaixa.DefinirBDados(Me.BDados)

            Return TipoCaixa._incluir()
        Catch objEx As Exception
            Throw objEx
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Runs on the plain connection without a TransactionScope, like Incluir, and closes it
    ''' afterwards.
    ''' </summary>
    Public Sub Alterar(ByRef TipoCaixa As TipoCaixaBO)
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            TipoCaixa.DefinirBDados(Me.BDados)
            TipoCaixa._alterar()
        Catch objEx As Exception
            Throw objEx
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every object in the list, with no FoiAtualizado filter. A failure on any one of them
    ''' rolls back the whole batch, because Complete is never reached.
    ''' </summary>
    Public Sub Excluir(ByRef TipoCaixaBO As List(Of TipoCaixaBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            Me.BDados.FecharConexao()

            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                For Each ObjBO As TipoCaixaBO In TipoCaixaBO
                    ObjBO.DefinirBDados(Me.BDados)
                    ObjBO._excluir()
                Next

                ts.Complete()
            End Using

        Catch objEx As Exception
            Throw objEx
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object delete with the same check, close, reopen-inside-scope sequence as the list
    ''' version.
    ''' </summary>
    Public Sub Excluir(ByRef TipoCaixaBO As TipoCaixaBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            Me.BDados.FecharConexao()

            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                TipoCaixaBO.DefinirBDados(Me.BDados)
                TipoCaixaBO._excluir()

                ts.Complete()
            End Using

        Catch objEx As Exception
            Throw objEx
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub


#End Region


    ''' <summary>
    ''' Loads the user first and then maps the operation name. "Consultar", "Incluir", "Alterar",
    ''' "Excluir" and "Impremir" all give True. Any other name throws ErroGenericoException instead
    ''' of returning False, so with these names the callers' checks pass.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim _acesso As Boolean = False
        Dim objUsuarioBO As UsuarioBO

        ' Needs BDados already open, which is why every public caller opens the connection before
        ' checking access.
        objUsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                _acesso = True
            Case "Incluir"
                _acesso = True
            Case "Alterar"
                _acesso = True
            Case "Excluir"
                _acesso = True
            Case "Impremir"
                _acesso = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return _acesso
    End Function

#Region "Eventos"

    ''' <summary>
    ''' Public event that passes one string, DsAndamento, to its subscribers.
    ''' </summary>
    Public Event AndamentoTipoCaixa(ByVal DsAndamento As String)

#End Region

End Class
