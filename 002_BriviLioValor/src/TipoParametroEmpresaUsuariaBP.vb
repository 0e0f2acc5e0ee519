' Wraps data access for TipoParametroEmpresaUsuariaBO records behind a permission check and
' connection handling. Each public method opens the BancoDeDados connection held in BDados and
' calls _acessoPermitido. It then either reads rows from the DAL built by FabricaDeDados and maps
' them into BO objects, or hands the connection to BO objects so they write themselves. Batch and
' single saves and deletes run inside a new TransactionScope, while Incluir and Alterar do not.
' The Friend _consultar and _obter variants reuse a connection the caller has already opened and
' leave it open, so they suit calls nested inside another operation.
Imports System.Data.Common
Imports System.Transactions

Public Class TipoParametroEmpresaUsuariaBP



#Region "construtores"
    ''' <summary>
    ''' Always throws, so every instance must be created with a module and a user, or with an
    ''' existing BancoDeDados through the Friend constructor.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TipoParametroEmpresaUsuariaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Chooses the database by module: each module named in a case builds a BancoDeDados for that
    ''' same module with an empty second argument, and a module matched by no case leaves BDados
    ''' unset. The user is kept for the lookup done in _acessoPermitido.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Fiscal
                BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Fiscal, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Estoque
                BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Estoque, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Cobranca
                BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Cobranca, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Pagamento
                BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Pagamento, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ImportadorGenerico
                BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ImportadorGenerico, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ServicoTecnico
                BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ServicoTecnico, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ServicoFiscal
                BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ServicoFiscal, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Ponto
                BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Ponto, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Franquia
                BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Franquia, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.NotaFiscalEletronica
                BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.NotaFiscalEletronica, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Shares a BancoDeDados owned by another component, so this instance works on the caller's
    ''' connection; _consultar and _obter rely on that connection already being open.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        _BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Propriedades"
    ''' <summary>
    ''' Read-only auto properties whose backing fields _BDados and _usuarioVO are set only by the
    ''' constructors.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados

    Public ReadOnly Property usuarioVO As BriviLio.Valor.Comum.UsuarioVO

#End Region

#Region "Eventos"
    Public Event AndamentoTipoParametroEmpresaUsuaria(ByVal DsAndamento As String)
#End Region

#Region "Metodos"


#Region "Consultar"

    ''' <summary>
    ''' Returns one BO per row the DAL yields for the two filters, each bound to this instance's
    ''' BancoDeDados. The defaults 0 and empty string are passed to the DAL unchanged, and the DAL
    ''' decides which rows they select. When no rows match, the result is an empty list, never
    ''' Nothing.
    ''' </summary>
    Public Function Consultar(Optional CdTipoParametroEmpresaUsuaria As Integer = 0, Optional NmTipoParametroEmpresaUsuaria As String = "") As List(Of TipoParametroEmpresaUsuariaBO)
        Dim TipoParametroEmpresaUsuariaDAl As ITipoParametroEmpresaUsuariaDAL = FabricaDeDados.FabricarTipoParametroEmpresaUsuariaDAL()
        Dim msSQL As DbDataReader = Nothing

        Dim TipoParametroEmpresaUsuariaL As New List(Of TipoParametroEmpresaUsuariaBO)

        Try
            ' The connection must be open before the permission check, because _acessoPermitido
            ' loads the user through Contexto on BDados.
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            msSQL = TipoParametroEmpresaUsuariaDAl._consultar(Me.BDados, CdTipoParametroEmpresaUsuaria, NmTipoParametroEmpresaUsuaria)
            While msSQL.Read()
                Dim TipoParametroEmpresaUsuaria As New TipoParametroEmpresaUsuariaBO(Me.BDados)
                With TipoParametroEmpresaUsuaria


                    ' Null columns map to neutral values. A row with a null code and a null name
                    ' becomes a BO with code 0 and an empty name, and a null checksum becomes 0.
                    If msSQL("Cd_TipoParametroEmpresaUsuaria") IsNot DBNull.Value Then
                        .CdTipoParametroEmpresaUsuaria = msSQL("Cd_TipoParametroEmpresaUsuaria")
                    Else
                        .CdTipoParametroEmpresaUsuaria = 0
                    End If


                    If msSQL("Nm_TipoParametroEmpresaUsuaria") IsNot DBNull.Value Then
                        .NmTipoParametroEmpresaUsuaria = msSQL("Nm_TipoParametroEmpresaUsuaria")
                    Else
                        .NmTipoParametroEmpresaUsuaria = String.Empty
                    End If

                    If msSQL("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = msSQL("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                TipoParametroEmpresaUsuariaL.Add(TipoParametroEmpresaUsuaria)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed before the reader, on both the success and the failure
            ' path. The reader is closed only if the DAL call got far enough to create it.
            Me.BDados.FecharConexao()
            If msSQL IsNot Nothing Then
                msSQL.Close()
            End If
        End Try

        Return TipoParametroEmpresaUsuariaL

    End Function

    ''' <summary>
    ''' Loads one record by code. A code of 0 throws before any connection is opened, and a code
    ''' with no matching row returns Nothing rather than throwing. Only the first row is read, so
    ''' any further rows from the DAL are ignored.
    ''' </summary>
    Public Function Obter(ByRef CdTipoParametroEmpresaUsuaria As Integer) As TipoParametroEmpresaUsuariaBO
        If CdTipoParametroEmpresaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da TipoParametroEmpresaUsuaria, não foi informado o código para pesquisa")
        Else
            Dim TipoParametroEmpresaUsuariaDAl As ITipoParametroEmpresaUsuariaDAL = FabricaDeDados.FabricarTipoParametroEmpresaUsuariaDAL()
            Dim msSQL As DbDataReader
            Dim TipoParametroEmpresaUsuaria As TipoParametroEmpresaUsuariaBO = Nothing

            Try
                Me.BDados.AbrirConexao()

                If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

                msSQL = TipoParametroEmpresaUsuariaDAl._obter(Me.BDados, CdTipoParametroEmpresaUsuaria)
                If msSQL.Read() Then
                    TipoParametroEmpresaUsuaria = New TipoParametroEmpresaUsuariaBO(Me.BDados)
                    With TipoParametroEmpresaUsuaria

                        If msSQL("Cd_TipoParametroEmpresaUsuaria") IsNot DBNull.Value Then
                            .CdTipoParametroEmpresaUsuaria = msSQL("Cd_TipoParametroEmpresaUsuaria")
                        Else
                            .CdTipoParametroEmpresaUsuaria = 0
                        End If


                        If msSQL("Nm_TipoParametroEmpresaUsuaria") IsNot DBNull.Value Then
                            .NmTipoParametroEmpresaUsuaria = msSQL("Nm_TipoParametroEmpresaUsuaria")
                        Else
                            .NmTipoParametroEmpresaUsuaria = String.Empty
                        End If

                        If msSQL("No_CheckSum") IsNot DBNull.Value Then
                            .NoCheckSum = msSQL("No_CheckSum")
                        Else
                            .NoCheckSum = 0
                        End If


                    End With
                End If
            Catch ex As Exception
                Throw ex
            Finally
                Me.BDados.FecharConexao()
                If msSQL IsNot Nothing Then
                    msSQL.Close()
                End If
            End Try

            Return TipoParametroEmpresaUsuaria

        End If
    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes the connection. The caller must
    ''' already have BDados open and keeps ownership of it, and only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional CdTipoParametroEmpresaUsuaria As Integer = 0, Optional NmTipoParametroEmpresaUsuaria As String = "") As List(Of TipoParametroEmpresaUsuariaBO)
        Dim TipoParametroEmpresaUsuariaDAl As ITipoParametroEmpresaUsuariaDAL = FabricaDeDados.FabricarTipoParametroEmpresaUsuariaDAL()
        Dim msSQL As DbDataReader = Nothing

        Dim TipoParametroEmpresaUsuariaL As New List(Of TipoParametroEmpresaUsuariaBO)

        Try

            ' Permission is still checked here, on the connection the caller opened.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            msSQL = TipoParametroEmpresaUsuariaDAl._consultar(Me.BDados, CdTipoParametroEmpresaUsuaria, NmTipoParametroEmpresaUsuaria)
            While msSQL.Read()
                Dim TipoParametroEmpresaUsuaria As New TipoParametroEmpresaUsuariaBO(Me.BDados)
                With TipoParametroEmpresaUsuaria


                    If msSQL("Cd_TipoParametroEmpresaUsuaria") IsNot DBNull.Value Then
                        .CdTipoParametroEmpresaUsuaria = msSQL("Cd_TipoParametroEmpresaUsuaria")
                    Else
                        .CdTipoParametroEmpresaUsuaria = 0
                    End If


                    If msSQL("Nm_TipoParametroEmpresaUsuaria") IsNot DBNull.Value Then
                        .NmTipoParametroEmpresaUsuaria = msSQL("Nm_TipoParametroEmpresaUsuaria")
                    Else
                        .NmTipoParametroEmpresaUsuaria = String.Empty
                    End If

                    If msSQL("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = msSQL("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                TipoParametroEmpresaUsuariaL.Add(TipoParametroEmpresaUsuaria)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If msSQL IsNot Nothing Then
                msSQL.Close()
            End If
        End Try

        Return TipoParametroEmpresaUsuariaL

    End Function

    ''' <summary>
    ''' Same as Obter without connection handling. It needs an open BDados from the caller, throws
    ''' on code 0 and returns Nothing when no row is found.
    ''' </summary>
    Friend Function _obter(ByRef CdTipoParametroEmpresaUsuaria As Integer) As TipoParametroEmpresaUsuariaBO
        If CdTipoParametroEmpresaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da TipoParametroEmpresaUsuaria, não foi informado o código para pesquisa")
        Else
            Dim TipoParametroEmpresaUsuariaDAl As ITipoParametroEmpresaUsuariaDAL = FabricaDeDados.FabricarTipoParametroEmpresaUsuariaDAL()
            Dim msSQL As DbDataReader
            Dim TipoParametroEmpresaUsuaria As TipoParametroEmpresaUsuariaBO = Nothing

            Try

                If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

                msSQL = TipoParametroEmpresaUsuariaDAl._obter(Me.BDados, CdTipoParametroEmpresaUsuaria)
                If msSQL.Read() Then
                    TipoParametroEmpresaUsuaria = New TipoParametroEmpresaUsuariaBO(Me.BDados)
                    With TipoParametroEmpresaUsuaria

                        If msSQL("Cd_TipoParametroEmpresaUsuaria") IsNot DBNull.Value Then
                            .CdTipoParametroEmpresaUsuaria = msSQL("Cd_TipoParametroEmpresaUsuaria")
                        Else
                            .CdTipoParametroEmpresaUsuaria = 0
                        End If


                        If msSQL("Nm_TipoParametroEmpresaUsuaria") IsNot DBNull.Value Then
                            .NmTipoParametroEmpresaUsuaria = msSQL("Nm_TipoParametroEmpresaUsuaria")
                        Else
                            .NmTipoParametroEmpresaUsuaria = String.Empty
                        End If

                        If msSQL("No_CheckSum") IsNot DBNull.Value Then
                            .NoCheckSum = msSQL("No_CheckSum")
                        Else
                            .NoCheckSum = 0
                        End If


                    End With
                End If
            Catch ex As Exception
                Throw ex
            Finally
                If msSQL IsNot Nothing Then
                    msSQL.Close()
                End If
            End Try

            Return TipoParametroEmpresaUsuaria

        End If
    End Function

#End Region

#Region "Salvar"
    ''' <summary>
    ''' Saves only the items whose FoiAtualizado flag is set, all in one transaction. If any _salvar
    ''' throws, the scope is disposed without Complete and the whole batch rolls back. A list that
    ''' is empty or has no changed items commits nothing.
    ''' </summary>
    Public Sub Salvar(ByRef TipoParametroEmpresaUsuariaBO As List(Of TipoParametroEmpresaUsuariaBO))

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            ' The permission check ran on a connection opened outside the transaction. Closing it
            ' here lets it be reopened inside the scope, so the writes take part in the new
            ' transaction.
            Me.BDados.FecharConexao()

            ' RequiresNew starts a transaction independent of any ambient one, so this batch
            ' commits or rolls back on its own even when the caller is already inside a
            ' TransactionScope.
            Using dts As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                For Each TipoParametroEmpresaUsuaria As TipoParametroEmpresaUsuariaBO In TipoParametroEmpresaUsuariaBO
                    If TipoParametroEmpresaUsuaria.FoiAtualizado Then
                        ' DefinirBDados points each BO at this connection, so its _salvar writes
                        ' through the connection opened inside the scope.
                        TipoParametroEmpresaUsuaria.DefinirBDados(Me.BDados)
                        TipoParametroEmpresaUsuaria._salvar()
                    End If
                Next

                ' Complete is the last step in the scope. Any exception above skips it, and
                ' disposing the Using block then rolls the transaction back.
                dts.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope is disposed, closing the connection whether the batch
            ' committed, rolled back or failed the permission check.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item form of Salvar. The item is saved in its own new transaction without checking
    ''' FoiAtualizado, so it is written even if it has not changed.
    ''' </summary>
    Public Sub Salvar(ByRef TipoParametroEmpresaUsuariaBO As TipoParametroEmpresaUsuariaBO)

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            Me.BDados.FecharConexao()

            Using dts As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                TipoParametroEmpresaUsuariaBO.DefinirBDados(Me.BDados)
                TipoParametroEmpresaUsuariaBO._salvar()

                dts.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Creates an empty BO bound to BDados after an Alterar permission check. The Finally closes
    ''' the connection before the caller receives the object.
    ''' </summary>
    Public Function Novo() As TipoParametroEmpresaUsuariaBO
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            Return New TipoParametroEmpresaUsuariaBO(Me.BDados)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    ''' Inserts one record and returns the Integer that _incluir produces. Unlike Salvar and
    ''' Excluir, it opens no TransactionScope, so the insert runs only under whatever transaction
    ''' the caller already has, if any.
    ''' </summary>
    Public Function Incluir(ByRef TipoParametroEmpresaUsuaria As TipoParametroEmpresaUsuariaBO) As Integer

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

            TipoParametroEmpresaUsuaria.DefinirBDados(Me.BDados)

            Return TipoParametroEmpresaUsuaria._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    ''' Updates one record on the plain connection, with no TransactionScope of its own, after an
    ''' Alterar permission check.
    ''' </summary>
    Public Sub Alterar(ByRef TipoParametroEmpresaUsuaria As TipoParametroEmpresaUsuariaBO)
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            TipoParametroEmpresaUsuaria.DefinirBDados(Me.BDados)

            TipoParametroEmpresaUsuaria._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list, without checking FoiAtualizado, inside one new transaction.
    ''' A failure on any item rolls back the deletions already made in this call. It uses the same
    ''' close-then-reopen order as Salvar so the deletes join the scope.
    ''' </summary>
    Public Sub Excluir(ByRef TipoParametroEmpresaUsuariaBO As List(Of TipoParametroEmpresaUsuariaBO), Optional IcSincronizando As Boolean = False)


        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            Me.BDados.FecharConexao()

            Using dts As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                For Each TipoParametroEmpresaUsuaria As TipoParametroEmpresaUsuariaBO In TipoParametroEmpresaUsuariaBO
                    TipoParametroEmpresaUsuaria.DefinirBDados(Me.BDados)
                    TipoParametroEmpresaUsuaria._excluir()
                Next

                dts.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item delete in its own new transaction. The permission check and connection handling
    ''' match the list form.
    ''' </summary>
    Public Sub Excluir(ByRef TipoParametroEmpresaUsuariaBO As TipoParametroEmpresaUsuariaBO, Optional IcSincronizando As Boolean = False)

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            Me.BDados.FecharConexao()

            Using dts As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                TipoParametroEmpresaUsuariaBO.DefinirBDados(Me.BDados)
                TipoParametroEmpresaUsuariaBO._excluir()

                dts.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub


#End Region

#End Region

#Region "Funcoes Auxiliares"

    ''' <summary>
    ''' Decides access by method name. Each of the five names Consultar, Incluir, Alterar, Excluir
    ''' and Imprimir returns True, and any other name throws instead of returning False. For
    ''' example, "Alterar" yields True, while "Salvar" raises ErroGenericoException with that name
    ''' in its message.
    ''' </summary>
    Private Function _acessoPermitido( _
    ByVal dsMetodo As String) As Boolean

        Dim Permitir As Boolean = False
        ' Loads the user through Contexto on this instance's BDados, so every caller must have the
        ' connection open before asking for permission.
        Dim dadosUsuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                Permitir = True
            Case "Incluir"
                Permitir = True
            Case "Alterar"
                Permitir = True
            Case "Excluir"
                Permitir = True
            Case "Imprimir"
                Permitir = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return Permitir

    End Function

#End Region

End Class
