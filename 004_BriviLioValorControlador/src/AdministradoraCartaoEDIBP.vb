' Builds card-administrator EDI business objects from database rows and passes them back to their
' own persistence calls. A shared BancoDeDados created from the user's NmControlador is opened at
' the start of every public operation and closed in a Finally block. Readers map each column
' through a DBNull test, so null values arrive as String.Empty or 0. Saves and deletes first check
' permission on one connection and close it. They then open a RequiresNew TransactionScope and
' reopen the connection inside it, so the batch commits only if every business-object call
' succeeds.
Imports BriviLio.Valor.Comum
Imports System.Transactions

Public Class AdministradoraCartaoEDIBP
    ''' <summary>
    ''' Single BancoDeDados used by every method of this instance; each method opens and closes it
    ''' itself, so calls on one instance share one connection state.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As UsuarioVO

    Public Sub New(UsuarioVO As UsuarioVO)
        ' _usuarioVO is kept as well because _acessoPermitido resolves the user and its group
        ' again on every check.
        _BDados = FabricaDeDados.BancoDeDadosBriviLio(UsuarioVO.NmControlador)
        _usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            BDados = _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            usuarioVO = _usuarioVO
        End Get
    End Property

    'Eventos
    Public Event AndamentoAdministradoraCartaoEDI(ByVal DsAndamento As String)

    ''' <summary>
    ''' Filters go to the DAL unchanged, with defaults 0, empty string and 0. This reader expects
    ''' snake_case column names such as id_adquirente and nm_estabelecimento, unlike the aliased
    ''' names read by _consultar. It runs no _acessoPermitido check. It never sets
    ''' NoLeiauteImportacaoEDI or DsComplementoCaminhoArquivosEDI, so those keep whatever the
    ''' business object starts with.
    ''' </summary>
    Public Function Consultar(Optional ByVal IdAdministradoraCartao As Integer = 0, Optional ByVal NmAdministradoraCartao As String = "", Optional NoLeiauteImportacao As Integer = 0) As List(Of AdministradoraCartaoEDIBO)

        Dim DAO As IAdministradoraCartaoEDIDAL = FabricaDeDados.FabricarAdministradoraCartaoEDIDAL
        Dim DR As Common.DbDataReader = Nothing
        Dim lista As New List(Of AdministradoraCartaoEDIBO)

        Try
            BDados.AbrirConexao()

            DR = DAO._consultar(BDados, IdAdministradoraCartao, NmAdministradoraCartao, NoLeiauteImportacao)

            ' Each row becomes a new business object sharing BDados; when the query returns no
            ' rows the method returns an empty list, not Nothing.
            While DR.Read
                Dim bo As New AdministradoraCartaoEDIBO(BDados)
                With bo
                    If Not DR("ds_raiz_caminho_arquivo_ee") Is DBNull.Value Then .DsRaizCaminhoArquivosEDI = DR("ds_raiz_caminho_arquivo_ee") Else .DsRaizCaminhoArquivosEDI = String.Empty
                    If Not DR("ds_raiz_caminho_historico_arquivo_ee") Is DBNull.Value Then .DsRaizCaminhoHistoricoArquivosEDI = DR("ds_raiz_caminho_historico_arquivo_ee") Else .DsRaizCaminhoHistoricoArquivosEDI = String.Empty
                    If Not DR("ds_dominio_email") Is DBNull.Value Then .DsDominioEmail = DR("ds_dominio_email") Else .DsDominioEmail = String.Empty
                    If Not DR("id_adquirente") Is DBNull.Value Then .IdAdministradoraCartao = DR("id_adquirente") Else .IdAdministradoraCartao = 0
                    If Not DR("nm_adquirente") Is DBNull.Value Then .NmAdministradoraCartao = DR("nm_adquirente") Else .NmAdministradoraCartao = String.Empty
                    ' The establishment columns feed different properties here:
                    ' no_codigo_estabelecimento becomes NoEstabelecimento, id_estabelecimento
                    ' becomes IdCliente and nm_estabelecimento becomes NmApelido. For example, a
                    ' NULL id_estabelecimento gives IdCliente = String.Empty.
                    If Not DR("no_codigo_estabelecimento") Is DBNull.Value Then .NoEstabelecimento = DR("no_codigo_estabelecimento") Else .NoEstabelecimento = String.Empty
                    If Not DR("id_estabelecimento") Is DBNull.Value Then .IdCliente = DR("id_estabelecimento") Else .IdCliente = String.Empty
                    If Not DR("nm_estabelecimento") Is DBNull.Value Then .NmApelido = DR("nm_estabelecimento") Else .NmApelido = String.Empty
                    If Not DR("No_CheckSum") Is DBNull.Value Then .NoCheckSum = DR("No_CheckSum") Else .NoCheckSum = 0

                End With
                lista.Add(bo)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed before the reader. DR is still Nothing if AbrirConexao or
            ' the DAO call threw, which is why the Nothing test guards Close.
            BDados.FecharConexao()
            If Not DR Is Nothing Then
                DR.Close()
            End If
        End Try

        Return lista

    End Function

    ''' <summary>
    ''' Returns Nothing when the DAL yields no row, and reads only the first row otherwise. It fills
    ''' nine fields and leaves DsDominioEmail and NmApelido unset; its body matches the Friend
    ''' _obter.
    ''' </summary>
    Public Function Obter(ByVal IdAdministradoraCartao As Integer) As AdministradoraCartaoEDIBO

        Dim DAO As IAdministradoraCartaoEDIDAL = FabricaDeDados.FabricarAdministradoraCartaoEDIDAL
        Dim DR As Common.DbDataReader = Nothing
        Dim bo As AdministradoraCartaoEDIBO = Nothing
        Try
            BDados.AbrirConexao()

            ' The check must follow AbrirConexao because _acessoPermitido loads the user and group
            ' through the same BDados.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DR = DAO._obter(BDados, IdAdministradoraCartao)

            If DR.Read Then

                bo = New AdministradoraCartaoEDIBO(BDados)

                With bo
                    If Not DR("DsRaizCaminhoArquivosEDI") Is DBNull.Value Then .DsRaizCaminhoArquivosEDI = DR("DsRaizCaminhoArquivosEDI") Else .DsRaizCaminhoArquivosEDI = String.Empty
                    If Not DR("DsRaizCaminhoHistoricoArquivosEDI") Is DBNull.Value Then .DsRaizCaminhoHistoricoArquivosEDI = DR("DsRaizCaminhoHistoricoArquivosEDI") Else .DsRaizCaminhoHistoricoArquivosEDI = String.Empty
                    If Not DR("IdAdministradoraCartao") Is DBNull.Value Then .IdAdministradoraCartao = DR("IdAdministradoraCartao") Else .IdAdministradoraCartao = 0
                    If Not DR("NmAdministradoraCartao") Is DBNull.Value Then .NmAdministradoraCartao = DR("NmAdministradoraCartao") Else .NmAdministradoraCartao = String.Empty
                    If Not DR("NoLeiauteImportacaoEDI") Is DBNull.Value Then .NoLeiauteImportacaoEDI = DR("NoLeiauteImportacaoEDI") Else .NoLeiauteImportacaoEDI = 0
                    If Not DR("NoEstabelecimento") Is DBNull.Value Then .NoEstabelecimento = DR("NoEstabelecimento") Else .NoEstabelecimento = String.Empty
                    If Not DR("IdCliente") Is DBNull.Value Then .IdCliente = DR("IdCliente") Else .IdCliente = String.Empty
                    If Not DR("DsComplementoCaminhoArquivosEDI") Is DBNull.Value Then .DsComplementoCaminhoArquivosEDI = DR("DsComplementoCaminhoArquivosEDI") Else .DsComplementoCaminhoArquivosEDI = String.Empty
                    If Not DR("No_CheckSum") Is DBNull.Value Then .NoCheckSum = DR("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not DR Is Nothing Then
                DR.Close()
            End If
        End Try

        Return bo

    End Function

    'DAO
    Friend Function _consultar(Optional ByVal IdAdministradoraCartao As Integer = 0, Optional ByVal NmAdministradoraCartao As String = "", Optional NoLeiauteImportacao As Integer = 0) As List(Of AdministradoraCartaoEDIBO)

        ' Friend counterpart of Consultar that does check permission. It reads the aliased column
        ' names and fills eleven fields, including NoLeiauteImportacaoEDI, NmApelido and
        ' DsComplementoCaminhoArquivosEDI.
        Dim DAO As IAdministradoraCartaoEDIDAL = FabricaDeDados.FabricarAdministradoraCartaoEDIDAL
        Dim DR As Common.DbDataReader = Nothing
        Dim lista As New List(Of AdministradoraCartaoEDIBO)

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DR = DAO._consultar(BDados, IdAdministradoraCartao, NmAdministradoraCartao, NoLeiauteImportacao)

            ' An empty result leaves lista empty rather than Nothing, so callers can iterate
            ' without a null test.
            While DR.Read
                Dim bo As New AdministradoraCartaoEDIBO(BDados)
                With bo
                    If Not DR("DsRaizCaminhoArquivosEDI") Is DBNull.Value Then .DsRaizCaminhoArquivosEDI = DR("DsRaizCaminhoArquivosEDI") Else .DsRaizCaminhoArquivosEDI = String.Empty
                    If Not DR("DsRaizCaminhoHistoricoArquivosEDI") Is DBNull.Value Then .DsRaizCaminhoHistoricoArquivosEDI = DR("DsRaizCaminhoHistoricoArquivosEDI") Else .DsRaizCaminhoHistoricoArquivosEDI = String.Empty
                    If Not DR("DsDominioEmail") Is DBNull.Value Then .DsDominioEmail = DR("DsDominioEmail") Else .DsDominioEmail = String.Empty
                    If Not DR("IdAdministradoraCartao") Is DBNull.Value Then .IdAdministradoraCartao = DR("IdAdministradoraCartao") Else .IdAdministradoraCartao = 0
                    If Not DR("NmAdministradoraCartao") Is DBNull.Value Then .NmAdministradoraCartao = DR("NmAdministradoraCartao") Else .NmAdministradoraCartao = String.Empty
                    If Not DR("NoLeiauteImportacaoEDI") Is DBNull.Value Then .NoLeiauteImportacaoEDI = DR("NoLeiauteImportacaoEDI") Else .NoLeiauteImportacaoEDI = 0
                    If Not DR("NoEstabelecimento") Is DBNull.Value Then .NoEstabelecimento = DR("NoEstabelecimento") Else .NoEstabelecimento = String.Empty
                    If Not DR("IdCliente") Is DBNull.Value Then .IdCliente = DR("IdCliente") Else .IdCliente = String.Empty
                    If Not DR("NmApelido") Is DBNull.Value Then .NmApelido = DR("NmApelido") Else .NmApelido = String.Empty
                    If Not DR("DsComplementoCaminhoArquivosEDI") Is DBNull.Value Then .DsComplementoCaminhoArquivosEDI = DR("DsComplementoCaminhoArquivosEDI") Else .DsComplementoCaminhoArquivosEDI = String.Empty
                    If Not DR("No_CheckSum") Is DBNull.Value Then .NoCheckSum = DR("No_CheckSum") Else .NoCheckSum = 0
                End With
                lista.Add(bo)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not DR Is Nothing Then
                DR.Close()
            End If
        End Try

        Return lista

    End Function

    ''' <summary>
    ''' Friend counterpart of Obter with the same nine mapped fields. It returns Nothing when no row
    ''' matches IdAdministradoraCartao.
    ''' </summary>
    Friend Function _obter(ByVal IdAdministradoraCartao As Integer) As AdministradoraCartaoEDIBO

        Dim DAO As IAdministradoraCartaoEDIDAL = FabricaDeDados.FabricarAdministradoraCartaoEDIDAL
        Dim DR As Common.DbDataReader = Nothing
        Dim bo As AdministradoraCartaoEDIBO = Nothing
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DR = DAO._obter(BDados, IdAdministradoraCartao)

            If DR.Read Then

                bo = New AdministradoraCartaoEDIBO(BDados)

                With bo
                    If Not DR("DsRaizCaminhoArquivosEDI") Is DBNull.Value Then .DsRaizCaminhoArquivosEDI = DR("DsRaizCaminhoArquivosEDI") Else .DsRaizCaminhoArquivosEDI = String.Empty
                    If Not DR("DsRaizCaminhoHistoricoArquivosEDI") Is DBNull.Value Then .DsRaizCaminhoHistoricoArquivosEDI = DR("DsRaizCaminhoHistoricoArquivosEDI") Else .DsRaizCaminhoHistoricoArquivosEDI = String.Empty
                    If Not DR("IdAdministradoraCartao") Is DBNull.Value Then .IdAdministradoraCartao = DR("IdAdministradoraCartao") Else .IdAdministradoraCartao = 0
                    If Not DR("NmAdministradoraCartao") Is DBNull.Value Then .NmAdministradoraCartao = DR("NmAdministradoraCartao") Else .NmAdministradoraCartao = String.Empty
                    If Not DR("NoLeiauteImportacaoEDI") Is DBNull.Value Then .NoLeiauteImportacaoEDI = DR("NoLeiauteImportacaoEDI") Else .NoLeiauteImportacaoEDI = 0
                    If Not DR("NoEstabelecimento") Is DBNull.Value Then .NoEstabelecimento = DR("NoEstabelecimento") Else .NoEstabelecimento = String.Empty
                    If Not DR("IdCliente") Is DBNull.Value Then .IdCliente = DR("IdCliente") Else .IdCliente = String.Empty
                    If Not DR("DsComplementoCaminhoArquivosEDI") Is DBNull.Value Then .DsComplementoCaminhoArquivosEDI = DR("DsComplementoCaminhoArquivosEDI") Else .DsComplementoCaminhoArquivosEDI = String.Empty
                    If Not DR("No_CheckSum") Is DBNull.Value Then .NoCheckSum = DR("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not DR Is Nothing Then
                DR.Close()
            End If
        End Try

        Return bo

    End Function

    'Salvar
    Public Sub Salvar(ByRef AdministradoraCartaoEDIBO As List(Of AdministradoraCartaoEDIBO))
        ' Saves a batch in one transaction, but only the objects flagged FoiAtualizado. An empty
        ' list, or one with nothing flagged, completes an empty transaction.
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection used for the permission check is closed so the one reopened inside
            ' the scope starts fresh within that transaction.
            BDados.FecharConexao()


            ' RequiresNew starts an independent transaction even when the caller is already inside
            ' one, so this batch commits or rolls back on its own.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each bo As AdministradoraCartaoEDIBO In AdministradoraCartaoEDIBO
                    ' Unchanged objects are skipped. For example, three objects with only the
                    ' second flagged lead to a single _salvar call.
                    If bo.FoiAtualizado Then
                        ' Each object is bound to this controller's BancoDeDados before saving, so
                        ' its _salvar runs on the connection opened inside the scope.
                        bo.DefinirBDados(BDados)
                        bo._salvar()
                    End If
                Next
                ' Complete is reached only when every _salvar returned normally. An exception
                ' leaves the Using block without it, and disposing the scope then rolls back all
                ' saves in the batch.
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex

        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-object variant: it calls _salvar without looking at FoiAtualizado, inside its own
    ''' RequiresNew scope.
    ''' </summary>
    Public Sub Salvar(ByRef AdministradoraCartaoEDIBO As AdministradoraCartaoEDIBO)
        Try
            BDados.AbrirConexao()


            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                AdministradoraCartaoEDIBO.DefinirBDados(BDados)
                AdministradoraCartaoEDIBO._salvar()

                ts.Complete()
            End Using

        Catch ex As Exception

            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    'Novo, Incluir e Alterar
    Public Function Novo() As AdministradoraCartaoEDIBO

        ' Creating a new object is gated on the "Alterar" permission name rather than "Incluir".
        ' The returned object is unsaved and bound to BDados; the Finally closes the connection
        ' after the Return value has been built.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New AdministradoraCartaoEDIBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Runs without a TransactionScope and returns whatever Integer _incluir produces; the object
    ''' is bound to BDados first so the insert uses the open connection.
    ''' </summary>
    Public Function Incluir(ByRef AdministradoraCartaoEDI As AdministradoraCartaoEDIBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            AdministradoraCartaoEDI.DefinirBDados(BDados)
            Return AdministradoraCartaoEDI._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Also runs without a TransactionScope, calling _alterar directly, whereas Salvar goes through
    ''' _salvar inside a transaction.
    ''' </summary>
    Public Sub Alterar(ByRef AdministradoraCartaoEDI As AdministradoraCartaoEDIBO)

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            AdministradoraCartaoEDI.DefinirBDados(BDados)
            AdministradoraCartaoEDI._alterar()

        Catch ex As Exception

            Throw ex

        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    'Excluir
    Public Sub Excluir(ByRef AdministradoraCartaoEDIBO As List(Of AdministradoraCartaoEDIBO), Optional ByVal IcSincronizando As Boolean = False)
        ' Deletes every object in the list, with no FoiAtualizado filter, inside one RequiresNew
        ' scope. If the third of five deletions throws, the first two are rolled back with it.
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each bo As AdministradoraCartaoEDIBO In AdministradoraCartaoEDIBO

                    ' Binding must precede _excluir so the delete runs on the connection opened
                    ' inside the scope.
                    bo.DefinirBDados(BDados)
                    bo._excluir()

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
    ''' Single-object delete following the same close, scope and reopen sequence as the list
    ''' version.
    ''' </summary>
    Public Sub Excluir(ByRef AdministradoraCartaoEDIBO As AdministradoraCartaoEDIBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                AdministradoraCartaoEDIBO.DefinirBDados(BDados)
                AdministradoraCartaoEDIBO._excluir()

                ts.Complete()
            End Using

        Catch ex As Exception

            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    'Metodos privados de apoio
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        ' Starts False, but every path through the Select either sets it to True or throws, so
        ' callers receive True or an exception.
        Dim IcAcessoPermitido As Boolean = False

        ' The user and its group are reloaded through Contexto on each call using BDados, so the
        ' connection must already be open. Their values do not take part in the Select below.
        Dim Usuario As UsuarioBO = Contexto._obterUsuario(BDados, _usuarioVO)
        Dim GrupoUsuario As GrupoUsuarioBO = Contexto._obterGrupoUsuario(BDados, Usuario.IdGrupoUsuario)

        ' Only the five exact names Consultar, Incluir, Alterar, Excluir and Imprimir are
        ' accepted, and the match is case-sensitive. Any other name, for example "Exportar",
        ' throws ErroGenericoException with that name embedded in the message.
        Select Case dsMetodo
            Case "Consultar"
                IcAcessoPermitido = True
            Case "Incluir"
                IcAcessoPermitido = True
            Case "Alterar"
                IcAcessoPermitido = True
            Case "Excluir"
                IcAcessoPermitido = True
            Case "Imprimir"
                IcAcessoPermitido = True
            Case Else
                Throw New ErroGenericoException("O usuário não tem permissão para modulo  : " & dsMetodo & " procure o suporte técnico")

        End Select

        Return IcAcessoPermitido

    End Function

    ''' <summary>
    ''' A lighter reader that fills only the five path, e-mail, id and name fields from the DAL's
    ''' dedicated query. The optional id defaults to 0 and is passed to the DAL as is.
    ''' </summary>
    Public Function CarregarAdministradoraCartaoEDI(Optional ByVal IdAdministradoraCartao As Integer = 0) As List(Of AdministradoraCartaoEDIBO)

        Dim DAO As IAdministradoraCartaoEDIDAL = FabricaDeDados.FabricarAdministradoraCartaoEDIDAL
        Dim DR As Common.DbDataReader = Nothing
        Dim lista As New List(Of AdministradoraCartaoEDIBO)

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            DR = DAO._carregarAdministradoraCartaoEDI(BDados, IdAdministradoraCartao)

            ' One object per row; a query with no rows yields an empty list.
            While DR.Read
                Dim bo As New AdministradoraCartaoEDIBO(BDados)
                With bo
                    If Not DR("DsRaizCaminhoArquivosEDI") Is DBNull.Value Then .DsRaizCaminhoArquivosEDI = DR("DsRaizCaminhoArquivosEDI") Else .DsRaizCaminhoArquivosEDI = String.Empty
                    If Not DR("DsRaizCaminhoHistoricoArquivosEDI") Is DBNull.Value Then .DsRaizCaminhoHistoricoArquivosEDI = DR("DsRaizCaminhoHistoricoArquivosEDI") Else .DsRaizCaminhoHistoricoArquivosEDI = String.Empty
                    If Not DR("DsDominioEmail") Is DBNull.Value Then .DsDominioEmail = DR("DsDominioEmail") Else .DsDominioEmail = String.Empty
                    If Not DR("IdAdministradoraCartao") Is DBNull.Value Then .IdAdministradoraCartao = DR("IdAdministradoraCartao") Else .IdAdministradoraCartao = 0
                    If Not DR("NmAdministradoraCartao") Is DBNull.Value Then .NmAdministradoraCartao = DR("NmAdministradoraCartao") Else .NmAdministradoraCartao = String.Empty
                End With
                lista.Add(bo)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' As in the other readers, the connection closes first and the reader closes only if
            ' the DAL call got far enough to return it.
            BDados.FecharConexao()
            If Not DR Is Nothing Then
                DR.Close()
            End If
        End Try

        Return lista

    End Function

End Class
