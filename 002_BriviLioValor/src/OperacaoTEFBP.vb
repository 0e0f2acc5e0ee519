' Business-layer access to TEF operation records: it reads rows through the DAL returned by
' FabricaDeDados.FabricarOperacaoTEFDAL, maps each row into an OperacaoTEFBO, and delegates
' saving, inclusion, alteration and deletion to the business objects themselves. Each public
' method opens the shared BancoDeDados, checks the permission through _acessoPermitido, does its
' work and closes the connection in Finally. Saving a list or deleting runs inside a new
' TransactionScope so that every affected record commits or rolls back together. The Friend
' _consultar and _obter variants skip opening and closing, so they run on a connection the caller
' already holds.
Imports System.Transactions
Imports BriviLio.Valor.DFe
Imports BriviLio.Valor.Comum

Public Class OperacaoTEFBP


    ''' <summary>
    ''' Connection wrapper shared by this class and by every OperacaoTEFBO it creates or binds
    ''' through DefinirBDados.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed to Contexto._obterUsuario during each permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
    Public Event AndamentoOperacaoTEF(ByVal DsAndamento As String)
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

    ''' <summary>
    ''' Always throws, so an instance can only be built with a module or with an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe OperacaoTEFBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Only the ten listed modules create a BancoDeDados, each with an empty second argument; any
    ''' other module value leaves _BDados unset.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.NFe : _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFe, "")
            Case Enumerador.ModuloSistema.CTe : _BDados = New BancoDeDados(Enumerador.ModuloSistema.CTe, "")
            Case Enumerador.ModuloSistema.MDFe : _BDados = New BancoDeDados(Enumerador.ModuloSistema.MDFe, "")
            Case Enumerador.ModuloSistema.TEF : _BDados = New BancoDeDados(Enumerador.ModuloSistema.TEF, "")
            Case Enumerador.ModuloSistema.PAF : _BDados = New BancoDeDados(Enumerador.ModuloSistema.PAF, "")
            Case Enumerador.ModuloSistema.GNRE : _BDados = New BancoDeDados(Enumerador.ModuloSistema.GNRE, "")
            Case Enumerador.ModuloSistema.Fundus : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Fundus, "")
            Case Enumerador.ModuloSistema.Benner : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Benner, "")
            Case Enumerador.ModuloSistema.Ursus : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Ursus, "")
            Case Enumerador.ModuloSistema.TomLight : _BDados = New BancoDeDados(Enumerador.ModuloSistema.TomLight, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses the caller's BancoDeDados, so this instance and the caller work on the same
    ''' connection, as the Friend _consultar and _obter expect.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    Public Function Consultar(Optional ByVal CdTipoRecebimento As Byte = 0, Optional ByVal NmRede As String = "", Optional ByVal NoTipoTransacao As Byte = 0) As List(Of OperacaoTEFBO)

        Dim OperacaoTEFDAL As IOperacaoTEFDAL = FabricaDeDados.FabricarOperacaoTEFDAL()
        Dim lista As List(Of OperacaoTEFBO) = New List(Of OperacaoTEFBO)()
        Dim dr As Common.DbDataReader = Nothing

        Try
            ' Opened before the permission check because _acessoPermitido loads the user through
            ' Contexto using this same BDados.
            BDados.AbrirConexao()

            'Verificando acesso do usuário ao método
            If Me._acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            dr = OperacaoTEFDAL._consultar(BDados, CdTipoRecebimento, NmRede, NoTipoTransacao)

            ' One OperacaoTEFBO per row; when the query returns no rows, an empty list is returned
            ' rather than Nothing.
            Do While dr.Read()

                Dim OperacaoTEFBO As OperacaoTEFBO = New OperacaoTEFBO(BDados)
                With OperacaoTEFBO

                    ' Each DBNull column gets a fallback: Nothing for the code, flag and
                    ' transaction type (the default of the property's type), String.Empty for
                    ' texts and 0 for the checksum.
                    If dr("Cd_TipoRecebimento") Is DBNull.Value = False Then .CdTipoRecebimento = dr("Cd_TipoRecebimento") Else .CdTipoRecebimento = Nothing

                    If dr("Ic_Sincronizado") Is DBNull.Value = False Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = Nothing

                    If dr("Nm_Rede") Is DBNull.Value = False Then .NmRede = dr("Nm_Rede") Else .NmRede = String.Empty

                    If dr("No_TipoTransacao") Is DBNull.Value = False Then .NoTipoTransacao = dr("No_TipoTransacao") Else .NoTipoTransacao = Nothing

                    If dr("Nm_TipoRecebimento") Is DBNull.Value = False Then .NmTipoRecebimento = dr("Nm_TipoRecebimento") Else .NmTipoRecebimento = String.Empty

                    If dr("Ds_CadastroECF") Is DBNull.Value = False Then .DsCadastroECF = dr("Ds_CadastroECF") Else .DsCadastroECF = String.Empty

                    If dr("No_CheckSum") Is DBNull.Value = False Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0

                End With

                lista.Add(OperacaoTEFBO)

            Loop

        Catch ex As Exception
            Throw ex

        Finally
            ' Runs on success and on failure, so the connection is never left open by this method.
            BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try

        Return lista


        End Function

    Public Function Obter(ByRef NmRede As String, ByRef NoTipoTransacao As Byte) As OperacaoTEFBO

        ' Rejects only a search with both keys empty: NmRede "" with NoTipoTransacao 0 throws,
        ' while NmRede "" with NoTipoTransacao 5 goes on to the query. For a Byte, Nothing
        ' compares as 0.
        If NmRede = String.Empty And NoTipoTransacao = Nothing Then Throw New Exception("Erro na consulta da OperacaoTEF, não foi informado o código para pesquisa")

        Dim OperacaoTEFDAL As IOperacaoTEFDAL = FabricaDeDados.FabricarOperacaoTEFDAL()
        Dim dr As Common.DbDataReader
        Dim retorno As OperacaoTEFBO = Nothing

        Try
            BDados.AbrirConexao()

            'Verificando acesso do usuário ao método
            If Me._acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            dr = OperacaoTEFDAL._obter(BDados, NmRede, NoTipoTransacao)

            ' Only the first row is read; when none is found the method returns Nothing.
            If dr.Read Then
                Dim OperacaoTEFBO As OperacaoTEFBO = New OperacaoTEFBO(BDados)
                With OperacaoTEFBO

                    If dr("Cd_TipoRecebimento") Is DBNull.Value = False Then .CdTipoRecebimento = dr("Cd_TipoRecebimento") Else .CdTipoRecebimento = Nothing

                    If dr("Ic_Sincronizado") Is DBNull.Value = False Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = Nothing

                    If dr("Nm_Rede") Is DBNull.Value = False Then .NmRede = dr("Nm_Rede") Else .NmRede = String.Empty

                    If dr("No_TipoTransacao") Is DBNull.Value = False Then .NoTipoTransacao = dr("No_TipoTransacao") Else .NoTipoTransacao = Nothing

                    If dr("Nm_TipoRecebimento") Is DBNull.Value = False Then .NmTipoRecebimento = dr("Nm_TipoRecebimento") Else .NmTipoRecebimento = String.Empty

                    If dr("Ds_CadastroECF") Is DBNull.Value = False Then .DsCadastroECF = dr("Ds_CadastroECF") Else .DsCadastroECF = String.Empty

                    If dr("No_CheckSum") Is DBNull.Value = False Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0

                End With

                retorno = OperacaoTEFBO
            End If

        Catch ex As Exception
            Throw ex

        Finally
            BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try

        Return retorno

    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but the caller must already have BDados open, because this method
    ''' neither opens nor closes the connection.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdTipoRecebimento As Byte = 0, Optional ByVal NmRede As String = "", Optional ByVal NoTipoTransacao As Byte = 0) As List(Of OperacaoTEFBO)
        Dim OperacaoTEFDAL As IOperacaoTEFDAL = FabricaDeDados.FabricarOperacaoTEFDAL()
        Dim lista As List(Of OperacaoTEFBO) = New List(Of OperacaoTEFBO)()
        Dim dr As Common.DbDataReader = Nothing

        Try

            'Verificando acesso do usuário ao método
            If Me._acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            dr = OperacaoTEFDAL._consultar(BDados, CdTipoRecebimento, NmRede, NoTipoTransacao)

            Do While dr.Read()

                Dim OperacaoTEFBO As OperacaoTEFBO = New OperacaoTEFBO(BDados)
                With OperacaoTEFBO

                    If dr("Cd_TipoRecebimento") Is DBNull.Value = False Then .CdTipoRecebimento = dr("Cd_TipoRecebimento") Else .CdTipoRecebimento = Nothing

                    If dr("Ic_Sincronizado") Is DBNull.Value = False Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = Nothing

                    If dr("Nm_Rede") Is DBNull.Value = False Then .NmRede = dr("Nm_Rede") Else .NmRede = String.Empty

                    If dr("No_TipoTransacao") Is DBNull.Value = False Then .NoTipoTransacao = dr("No_TipoTransacao") Else .NoTipoTransacao = Nothing

                    If dr("Nm_TipoRecebimento") Is DBNull.Value = False Then .NmTipoRecebimento = dr("Nm_TipoRecebimento") Else .NmTipoRecebimento = String.Empty

                    If dr("Ds_CadastroECF") Is DBNull.Value = False Then .DsCadastroECF = dr("Ds_CadastroECF") Else .DsCadastroECF = String.Empty

                    If dr("No_CheckSum") Is DBNull.Value = False Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0

                End With

                lista.Add(OperacaoTEFBO)

            Loop

        Catch ex As Exception
            Throw ex

        Finally
            ' Only the reader is closed here; the connection stays as the caller left it.
            If dr IsNot Nothing Then dr.Close()
        End Try

        Return lista


    End Function

    ''' <summary>
    ''' Single-record lookup for callers that already hold an open BDados; same key rule and mapping
    ''' as Obter.
    ''' </summary>
    Friend Function _obter(ByRef NmRede As String, ByRef NoTipoTransacao As Byte) As OperacaoTEFBO

        If NmRede = String.Empty And NoTipoTransacao = Nothing Then Throw New Exception("Erro na consulta da OperacaoTEF, não foi informado o código para pesquisa")

        Dim OperacaoTEFDAL As IOperacaoTEFDAL = FabricaDeDados.FabricarOperacaoTEFDAL()
        Dim dr As Common.DbDataReader
        Dim retorno As OperacaoTEFBO = Nothing

        Try

            'Verificando acesso do usuário ao método
            If Me._acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            dr = OperacaoTEFDAL._obter(BDados, NmRede, NoTipoTransacao)

            If dr.Read Then
                Dim OperacaoTEFBO As OperacaoTEFBO = New OperacaoTEFBO(BDados)
                With OperacaoTEFBO

                    If dr("Cd_TipoRecebimento") Is DBNull.Value = False Then .CdTipoRecebimento = dr("Cd_TipoRecebimento") Else .CdTipoRecebimento = Nothing

                    If dr("Ic_Sincronizado") Is DBNull.Value = False Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = Nothing

                    If dr("Nm_Rede") Is DBNull.Value = False Then .NmRede = dr("Nm_Rede") Else .NmRede = String.Empty

                    If dr("No_TipoTransacao") Is DBNull.Value = False Then .NoTipoTransacao = dr("No_TipoTransacao") Else .NoTipoTransacao = Nothing

                    If dr("Nm_TipoRecebimento") Is DBNull.Value = False Then .NmTipoRecebimento = dr("Nm_TipoRecebimento") Else .NmTipoRecebimento = String.Empty

                    If dr("Ds_CadastroECF") Is DBNull.Value = False Then .DsCadastroECF = dr("Ds_CadastroECF") Else .DsCadastroECF = String.Empty

                    If dr("No_CheckSum") Is DBNull.Value = False Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0

                End With

                retorno = OperacaoTEFBO
            End If

        Catch ex As Exception
            Throw ex

        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try

        Return retorno

    End Function

    ''' <summary>
    ''' Saves every business object in the list that reports FoiAtualizado, all in one transaction:
    ''' with three items of which one was changed, only that one calls _salvar. An empty list
    ''' completes the scope without any work.
    ''' </summary>
    Public Sub Salvar(ByRef OperacaoTEFBO As List(Of OperacaoTEFBO))
        Try
            BDados.AbrirConexao()

            'Verificando acesso do usuário ao método
            If Me._acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            ' Closed after the check so the connection is reopened inside the TransactionScope
            ' below rather than before it.
            BDados.FecharConexao()

            ' RequiresNew starts a transaction of its own even when the caller already has an
            ' ambient one, so these saves commit or roll back independently of it.
            Using t As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()  'Garantindo que todas operações utilizarão a mesma conexão

                For Each it As OperacaoTEFBO In OperacaoTEFBO
                    ' Unchanged items are skipped and are not rebound to this BDados.
                    If it.FoiAtualizado Then
                        it.DefinirBDados(BDados)
                        it._salvar()
                    End If
                Next

                ' Without Complete, disposing the scope rolls back every save made in the loop, as
                ' happens when any _salvar throws.
                t.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection reopened inside the scope, and the one from the check when the
            ' check itself fails.
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Single-object form of Salvar: the same permission check and new transaction, but the object
    ''' is saved whether or not FoiAtualizado is set.
    ''' </summary>
    Public Sub Salvar(ByRef OperacaoTEFBO As OperacaoTEFBO)
        Try
            BDados.AbrirConexao()

            'Verificando acesso do usuário ao método
            If Me._acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            BDados.FecharConexao()

            Using t As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()  'Garantindo que todas operações utilizarão a mesma conexão

                OperacaoTEFBO.DefinirBDados(BDados)
                OperacaoTEFBO._salvar()

                t.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try


    End Sub

    ''' <summary>
    ''' Requires the "Alterar" permission and returns an empty OperacaoTEFBO bound to this BDados;
    ''' the Finally still closes the connection after the Return value is built.
    ''' </summary>
    Public Function Novo() As OperacaoTEFBO
        Try
            BDados.AbrirConexao()

            'Verificando acesso do usuário ao método
            If Me._acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            Return New OperacaoTEFBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Inserts one record without a TransactionScope and returns the Integer produced by _incluir.
    ''' </summary>
    Public Function Incluir(ByRef OperacaoTEF As OperacaoTEFBO) As Integer

        Try
            BDados.AbrirConexao()

            'Verificando acesso do usuário ao método
            If Me._acessoPermitido("Incluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

            ' Binds the object to this connection so _incluir runs on the one opened above.
            OperacaoTEF.DefinirBDados(BDados)

            Return OperacaoTEF._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Updates one record through _alterar on this connection, with no TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef OperacaoTEF As OperacaoTEFBO)
        Try
            BDados.AbrirConexao()

            'Verificando acesso do usuário ao método
            If Me._acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            OperacaoTEF.DefinirBDados(BDados)
            OperacaoTEF._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every object in the list, with no FoiAtualizado filter, inside one new transaction,
    ''' so a failure on any item rolls back the items already deleted.
    ''' </summary>
    Public Sub Excluir(ByRef OperacaoTEFBO As List(Of OperacaoTEFBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            'Verificando acesso do usuário ao método
            If Me._acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()

            Using t As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()  'Garantindo que todas operações utilizarão a mesma conexão

                ' Each item is rebound to BDados before _excluir so all deletions use the
                ' connection opened inside the scope.
                For Each it As OperacaoTEFBO In OperacaoTEFBO
                    it.DefinirBDados(BDados)
                    it._excluir()
                Next

                t.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-object deletion with the same check-close-reopen sequence and its own transaction.
    ''' </summary>
    Public Sub Excluir(ByRef OperacaoTEFBO As OperacaoTEFBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            'Verificando acesso do usuário ao método
            If Me._acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()

            Using t As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()  'Garantindo que todas operações utilizarão a mesma conexão

                OperacaoTEFBO.DefinirBDados(BDados)
                OperacaoTEFBO._excluir()

                t.Complete()
            End Using


        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Maps an operation name to a permission: each of the five known names returns True, and any
    ''' other name throws instead of returning False. For example, "Imprimir" gives True, while
    ''' "Listar" raises ErroGenericoException with the name in its message.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim acessoPermitido As Boolean = False
        ' Needs BDados to be open, which is why every public method opens the connection before
        ' calling this check.
        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, Me.BDados)

        Select Case dsMetodo

            Case "Consultar"
                acessoPermitido = True

            Case "Incluir"
                acessoPermitido = True

            Case "Alterar"
                acessoPermitido = True

            Case "Excluir"
                acessoPermitido = True

            Case "Imprimir"
                acessoPermitido = True

            Case Else
                ' The method name is concatenated with the support hint before formatting, so both
                ' appear after the colon in the message.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))

        End Select

        Return acessoPermitido
    End Function

End Class
