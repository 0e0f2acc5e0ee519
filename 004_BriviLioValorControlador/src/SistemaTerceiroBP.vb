' Coordinates reads and writes of SistemaTerceiroBO records on behalf of one user. Each public
' method opens the shared BancoDeDados, runs _acessoPermitido, and hands the SQL work to an
' ISistemaTerceiroDAL or to the business object's own _salvar, _incluir, _alterar or _excluir. It
' then closes the connection in Finally. Reader rows are copied field by field into new
' SistemaTerceiroBO objects, with DBNull mapped to empty strings or zero. The Friend _consultar
' and _obter variants neither open nor close the connection, so they can run inside one the caller
' already holds. List and single saves and deletes run inside a new TransactionScope, so their
' items commit together or roll back together.
Imports System.Transactions
Imports BriviLio.Valor.Comum

Public Class SistemaTerceiroBP

    Public Event AndamentoSistemaTerceiro(ByVal DsAndamento As String)

    ''' <summary>
    ''' Set from FabricaDeDados when the instance is built. Every method here passes this same
    ''' reference to each BO it creates or saves, so opening and closing it in one method affects
    ''' the connection those BOs use.
    ''' </summary>
    Dim _BDados As BancoDeDados = FabricaDeDados.BancoDeDadosBriviLio

    ''' <summary>
    ''' Identity that _acessoPermitido resolves into a user and group on every call.
    ''' </summary>
    Dim _usuarioVO As UsuarioVO

    Public Sub New(ByVal UsuarioVO As UsuarioVO)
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

    ''' <summary>
    ''' The optional arguments go straight to the DAL as filters, and the DAL decides how the
    ''' defaults are read. The public default for IdSistemaTerceiro is -1 while _consultar defaults
    ''' to 0, so calling each without that argument sends different values. When nothing matches,
    ''' the result is an empty list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal DsChaveSistemaTerceiro As String = "", Optional ByVal IdSistemaTerceiro As Integer = -1, Optional ByVal NmSistemaTerceiro As String = "") As List(Of SistemaTerceiroBO)
        Dim SistemaTerceiroDAL As ISistemaTerceiroDAL = FabricaDeDados.FabricarSistemaTerceiroDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim SistemaTerceiroBOColl As New List(Of SistemaTerceiroBO)()
        Try

            ' The connection must be open before the permission check, because _acessoPermitido
            ' reads the user and group through BDados.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = SistemaTerceiroDAL._consultar(BDados, DsChaveSistemaTerceiro, IdSistemaTerceiro, NmSistemaTerceiro)

            ' Each row becomes a new BO bound to BDados. Every column is tested for DBNull first,
            ' because CType of DBNull.Value to String or Integer throws. A null becomes
            ' String.Empty for text and 0 for integers, so a row with a null NmSistemaTerceiro
            ' still yields a BO with an empty name.
            While dr.Read()
                Dim SistemaTerceiroBO As New SistemaTerceiroBO(BDados)
                With SistemaTerceiroBO
                    If Not dr.Item("DsChaveSistemaTerceiro") Is DBNull.Value Then
                        .DsChaveSistemaTerceiro = CType(dr.Item("DsChaveSistemaTerceiro"), String)
                    Else : .DsChaveSistemaTerceiro = String.Empty
                    End If
                    If Not dr.Item("DsSenhaCripto") Is DBNull.Value Then
                        .DsSenhaCripto = CType(dr.Item("DsSenhaCripto"), String)
                    Else : .DsSenhaCripto = String.Empty
                    End If
                    If Not dr.Item("IdSistemaTerceiro") Is DBNull.Value Then
                        .IdSistemaTerceiro = CType(dr.Item("IdSistemaTerceiro"), Integer)
                    Else : .IdSistemaTerceiro = 0
                    End If
                    If Not dr.Item("NmSistemaTerceiro") Is DBNull.Value Then
                        .NmSistemaTerceiro = CType(dr.Item("NmSistemaTerceiro"), String)
                    Else : .NmSistemaTerceiro = String.Empty
                    End If
                    ' The column is named No_CheckSum, with an underscore, while the BO property
                    ' is NoCheckSum.
                    If Not dr.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(dr.Item("No_CheckSum"), Integer)
                    Else : .NoCheckSum = 0
                    End If
                End With
                SistemaTerceiroBOColl.Add(SistemaTerceiroBO)
            End While

        Catch ex As Exception

            Throw ex
        Finally
            ' Runs on every exit from the Try, including the permission exception, so this method
            ' does not leave the connection open.
            BDados.FecharConexao()

            If Not dr Is Nothing Then dr.Close()

        End Try

        Return SistemaTerceiroBOColl

    End Function


    ''' <summary>
    ''' Reads at most one row. Only the first dr.Read() result is used, so any further rows from the
    ''' DAL are ignored. Returns Nothing when no row matches, and callers must check for that before
    ''' using the result.
    ''' </summary>
    Public Function Obter(ByRef IdSistemaTerceiro As Integer) As SistemaTerceiroBO
        Dim SistemaTerceiroDAL As ISistemaTerceiroDAL = FabricaDeDados.FabricarSistemaTerceiroDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim SistemaTerceiroBO As SistemaTerceiroBO = Nothing
        Try

            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The same mapping as Consultar follows, but with If instead of While, because a
            ' single record is expected.
            dr = SistemaTerceiroDAL._obter(BDados, IdSistemaTerceiro)

            If dr.Read() Then
                SistemaTerceiroBO = New SistemaTerceiroBO(BDados)
                With SistemaTerceiroBO
                    If Not dr.Item("DsChaveSistemaTerceiro") Is DBNull.Value Then
                        .DsChaveSistemaTerceiro = CType(dr.Item("DsChaveSistemaTerceiro"), String)
                    Else : .DsChaveSistemaTerceiro = String.Empty
                    End If
                    If Not dr.Item("DsSenhaCripto") Is DBNull.Value Then
                        .DsSenhaCripto = CType(dr.Item("DsSenhaCripto"), String)
                    Else : .DsSenhaCripto = String.Empty
                    End If
                    If Not dr.Item("IdSistemaTerceiro") Is DBNull.Value Then
                        .IdSistemaTerceiro = CType(dr.Item("IdSistemaTerceiro"), Integer)
                    Else : .IdSistemaTerceiro = 0
                    End If
                    If Not dr.Item("NmSistemaTerceiro") Is DBNull.Value Then
                        .NmSistemaTerceiro = CType(dr.Item("NmSistemaTerceiro"), String)
                    Else : .NmSistemaTerceiro = String.Empty
                    End If
                    If Not dr.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(dr.Item("No_CheckSum"), Integer)
                    Else : .NoCheckSum = 0
                    End If
                End With
               
            End If

        Catch ex As Exception

            Throw ex
        Finally
            BDados.FecharConexao()

            If Not dr Is Nothing Then dr.Close()

        End Try

        Return SistemaTerceiroBO

    End Function

    '''' -----------------------------------------------------------------------------
    ''''<summary>
    '''' Consulta quando existir uma transacao e/ou conexao aberta
    '''' </summary>
    '''' <param name="DsChaveSistemaTerceiro" type="System.String">
    ''''     <para>
    '''' PK
    '''' Chave Usada para acessar o sistema
    '''' </para>
    '''' </param>
    '''' <param name="IdSistemaTerceiro" type="System.Int32">
    ''''     <para>
    '''' Sequencial
    '''' </para>
    '''' </param>
    '''' <param name="NmSistemaTerceiro" type="System.String">
    ''''     <para>
    '''' Explicacao
    '''' </para>
    '''' </param>
    '''' <returns>
    ''''     <para>Colection de tipo SistemaTerceiroBO</para> 
    ''''     <list type="bullet">
    ''''         <item>
    ''''             <description>List[SistemaTerceiroBO]</description>
    ''''         </item>
    ''''     </list>
    '''' </returns>
    '''' -----------------------------------------------------------------------------
    Friend Function _consultar(Optional ByVal DsChaveSistemaTerceiro As String = "", Optional ByVal IdSistemaTerceiro As Integer = 0, Optional ByVal NmSistemaTerceiro As String = "") As List(Of SistemaTerceiroBO)
        Dim SistemaTerceiroDAL As ISistemaTerceiroDAL = FabricaDeDados.FabricarSistemaTerceiroDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim SistemaTerceiroBOColl As New List(Of SistemaTerceiroBO)()
        Try

            ' The permission check also reads through BDados, so it relies on the caller's open
            ' connection as well.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = SistemaTerceiroDAL._consultar(BDados, DsChaveSistemaTerceiro, IdSistemaTerceiro, NmSistemaTerceiro)

            While dr.Read()
                Dim SistemaTerceiroBO As New SistemaTerceiroBO(BDados)
                With SistemaTerceiroBO
                    If Not dr.Item("DsChaveSistemaTerceiro") Is DBNull.Value Then
                        .DsChaveSistemaTerceiro = CType(dr.Item("DsChaveSistemaTerceiro"), String)
                    Else : .DsChaveSistemaTerceiro = String.Empty
                    End If
                    If Not dr.Item("DsSenhaCripto") Is DBNull.Value Then
                        .DsSenhaCripto = CType(dr.Item("DsSenhaCripto"), String)
                    Else : .DsSenhaCripto = String.Empty
                    End If
                    If Not dr.Item("IdSistemaTerceiro") Is DBNull.Value Then
                        .IdSistemaTerceiro = CType(dr.Item("IdSistemaTerceiro"), Integer)
                    Else : .IdSistemaTerceiro = 0
                    End If
                    If Not dr.Item("NmSistemaTerceiro") Is DBNull.Value Then
                        .NmSistemaTerceiro = CType(dr.Item("NmSistemaTerceiro"), String)
                    Else : .NmSistemaTerceiro = String.Empty
                    End If
                    If Not dr.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(dr.Item("No_CheckSum"), Integer)
                    Else : .NoCheckSum = 0
                    End If
                End With
                SistemaTerceiroBOColl.Add(SistemaTerceiroBO)
            End While
        Catch ex As Exception

            Throw ex
        Finally
            ' Closing the reader is required before the same connection can run another command.
            If Not dr Is Nothing Then dr.Close()
        End Try

        Return SistemaTerceiroBOColl

    End Function

    '''' -----------------------------------------------------------------------------
    ''''<summary>
    '''' Obter quando existir uma transacao e/ou conexao aberta
    '''' </summary>
    '''' <param name="IdSistemaTerceiro" type="System.Int32">
    ''''     <para>
    '''' Sequencial
    '''' </para>
    '''' </param>
    '''' <returns>
    ''''     <para>BO tipado</para> 
    ''''     <list type="bullet">
    ''''         <item>
    ''''             <description>SistemaTerceiroBO</description>
    ''''         </item>
    ''''     </list>
    '''' </returns>
    '''' -----------------------------------------------------------------------------
    Friend Function _obter(ByRef IdSistemaTerceiro As Integer) As SistemaTerceiroBO
        Dim SistemaTerceiroDAL As ISistemaTerceiroDAL = FabricaDeDados.FabricarSistemaTerceiroDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim SistemaTerceiroBO As SistemaTerceiroBO = Nothing
        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = SistemaTerceiroDAL._obter(BDados, IdSistemaTerceiro)
            If dr.Read() Then
                SistemaTerceiroBO = New SistemaTerceiroBO(BDados)
                With SistemaTerceiroBO
                    If Not dr.Item("DsChaveSistemaTerceiro") Is DBNull.Value Then
                        .DsChaveSistemaTerceiro = CType(dr.Item("DsChaveSistemaTerceiro"), String)
                    Else : .DsChaveSistemaTerceiro = String.Empty
                    End If
                    If Not dr.Item("DsSenhaCripto") Is DBNull.Value Then
                        .DsSenhaCripto = CType(dr.Item("DsSenhaCripto"), String)
                    Else : .DsSenhaCripto = String.Empty
                    End If
                    If Not dr.Item("IdSistemaTerceiro") Is DBNull.Value Then
                        .IdSistemaTerceiro = CType(dr.Item("IdSistemaTerceiro"), Integer)
                    Else : .IdSistemaTerceiro = 0
                    End If
                    If Not dr.Item("NmSistemaTerceiro") Is DBNull.Value Then
                        .NmSistemaTerceiro = CType(dr.Item("NmSistemaTerceiro"), String)
                    Else : .NmSistemaTerceiro = String.Empty
                    End If
                    If Not dr.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(dr.Item("No_CheckSum"), Integer)
                    Else : .NoCheckSum = 0
                    End If
                End With
            
            End If

        Catch ex As Exception

            Throw ex
        Finally
            ' The reader is closed even when the mapping throws, so the caller's connection is not
            ' left with a pending reader.
            If Not dr Is Nothing Then dr.Close()
        End Try

        Return SistemaTerceiroBO

    End Function


    ''' <summary>
    ''' Only items whose FoiAtualizado flag is set are written; the others are skipped without
    ''' touching the database. The permission check uses its own short open and close, so the
    ''' connection is closed when the transaction scope starts.
    ''' </summary>
    Public Sub Salvar(ByRef SistemaTerceiroBO As List(Of SistemaTerceiroBO))
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            ' RequiresNew starts an independent transaction even when the caller already has one.
            ' The save therefore commits or rolls back on its own, whatever happens to an outer
            ' transaction.
            Using txScope As New TransactionScope(TransactionScopeOption.RequiresNew)

                ' Reopening inside the scope lets a provider that enlists when a connection opens
                ' join this new transaction.
                BDados.AbrirConexao()

                For Each SistemaTerceiroBOItem As SistemaTerceiroBO In SistemaTerceiroBO
                    If SistemaTerceiroBOItem.FoiAtualizado Then
                        ' Rebinds the item to this class's BDados, so that _salvar runs on the
                        ' connection opened inside the scope.
                        SistemaTerceiroBOItem.DefinirBDados(BDados)
                        SistemaTerceiroBOItem._salvar()
                    End If
                Next

                ' Complete only marks the scope for commit. If any _salvar throws, this line is
                ' skipped, and disposing the scope at End Using rolls back every item already
                ' saved.
                txScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes whichever open is current: the one from the permission check if it threw, or
            ' the one made inside the scope.
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Same sequence as the list overload, but for one BO, and it saves without checking
    ''' FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef SistemaTerceiroBO As SistemaTerceiroBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using txScope As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                SistemaTerceiroBO.DefinirBDados(BDados)
                SistemaTerceiroBO._salvar()

                txScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub


    ''' <summary>
    ''' Opens the connection only for the permission check, which tests Alterar rather than Incluir.
    ''' The returned BO holds the BDados reference, but Finally closes the connection before the
    ''' caller receives it.
    ''' </summary>
    Public Function Novo() As SistemaTerceiroBO
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return (New SistemaTerceiroBO(BDados))
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Unlike Salvar and Excluir, it is not wrapped in a TransactionScope. It returns whatever
    ''' Integer _incluir produces, and the connection is closed after the value is computed and
    ''' before control returns.
    ''' </summary>
    Public Function Incluir(ByRef SistemaTerceiro As SistemaTerceiroBO) As Integer
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            SistemaTerceiro.DefinirBDados(BDados)
            Return SistemaTerceiro._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Runs _alterar on the connection opened here, with no TransactionScope. A failure inside
    ''' _alterar is not rolled back by this method.
    ''' </summary>
    Public Sub Alterar(ByRef SistemaTerceiro As SistemaTerceiroBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            SistemaTerceiro.DefinirBDados(BDados)
            SistemaTerceiro._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, inside one RequiresNew
    ''' transaction. A failure on the third item, for example, rolls back the deletions of the first
    ''' two.
    ''' </summary>
    Public Sub Excluir(ByRef SistemaTerceiroBO As List(Of SistemaTerceiroBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            Using txScope As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ' Each item is rebound to the connection opened inside the scope before _excluir
                ' runs, the same as in the Salvar loop.
                For Each SistemaTerceiroBOItem As SistemaTerceiroBO In SistemaTerceiroBO
                    SistemaTerceiroBOItem.DefinirBDados(BDados)
                    SistemaTerceiroBOItem._excluir()
                Next

                txScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-item form of the delete: same open, check, close, then reopen inside a RequiresNew
    ''' scope, so the deletion commits only if _excluir returns normally.
    ''' </summary>
    Public Sub Excluir(ByRef SistemaTerceiroBO As SistemaTerceiroBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            Using txScope As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                SistemaTerceiroBO.DefinirBDados(BDados)
                SistemaTerceiroBO._excluir()

                txScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub


    ''' <summary>
    ''' Loads the user through Contexto, then that user's group, so BDados must already be open. The
    ''' decision then comes from dsMetodo alone: each of the five listed names returns True, and any
    ''' other name throws.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim acessoPermitido As Boolean = False

        Dim _usuarioBO As UsuarioBO = Contexto._obterUsuario(BDados, _usuarioVO)
        ' If _obterUsuario returns Nothing, reading IdGrupoUsuario here throws a
        ' NullReferenceException before any permission is decided.
        Dim _GrupoUsuarioBO As GrupoUsuarioBO = Contexto._obterGrupoUsuario(BDados, _usuarioBO.IdGrupoUsuario)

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
                ' Select Case compares strings under the file's Option Compare setting. Unless
                ' Option Compare Text is in effect, a lower-case "consultar" lands here and
                ' throws, while "Consultar" returns True.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select

        Return acessoPermitido
    End Function

End Class
