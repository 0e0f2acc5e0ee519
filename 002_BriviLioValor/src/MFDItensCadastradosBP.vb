' Provides read, save, create, insert, update and delete operations for registered MFD items on
' top of the data access layer from FabricaDeDados. Each instance holds one BancoDeDados and the
' caller's UsuarioVO. Public methods open that connection, run _acessoPermitido, do the work, and
' close the connection in Finally. Reads turn DbDataReader rows into MFDItensCadastradosBO
' objects, replacing DB nulls with empty strings, False or 0. Writes give each object the shared
' BancoDeDados through DefinirBDados before calling its own persistence method, and saves and
' deletes run inside a new TransactionScope. Friend members skip the open and close so that a
' caller can reuse a connection it already holds.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Validador
Imports System.Transactions

Public Class MFDItensCadastradosBP
    ''' <summary>
    ''' Shared by every operation and handed to each business object, so all work done by one
    ''' instance goes through this single BancoDeDados.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Used only by _acessoPermitido to load the user before each operation.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    Sub New()
        ' Always throws, so an instance can only be built with a module or with an existing
        ' BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe MFDItensCadastradosBP sem informar o módulo do Sistema")
    End Sub

    Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Each listed module builds a BancoDeDados for that same module with an empty second
        ' argument. A module value not listed here leaves _BDados as Nothing.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.BancoDados
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.BancoDados, "")
            Case Enumerador.ModuloSistema.Portaria
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Portaria, "")
            Case Enumerador.ModuloSistema.Expedição
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Expedição, "")
            Case Enumerador.ModuloSistema.Balanca
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Balanca, "")
            Case Enumerador.ModuloSistema.Associado
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Associado, "")
            Case Enumerador.ModuloSistema.Romaneio
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Romaneio, "")
            Case Enumerador.ModuloSistema.Valor
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Valor, "")
            Case Enumerador.ModuloSistema.ValorRamsoft
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorRamsoft, "")
            Case Enumerador.ModuloSistema.ValorTrf
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorTrf, "")
            Case Enumerador.ModuloSistema.ValorQuantico
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorQuantico, "")
        End Select

        _usuarioVO = UsuarioVO

    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados that the caller already owns instead of creating one. The Friend
    ''' _consultar and _obter methods depend on this, because they never open or close the
    ''' connection themselves.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados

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
    ''' Function Consultar Lista de MFDItensCadastrados
    ''' </summary>
    ''' <param name="Codigo">Optional</param>
    ''' <returns>Retorna uma lista com os dados da MFDItensCadastrados</returns>
    ''' ''' <remarks>Classe de Função</remarks>
    Public Function Consultar(Optional ByVal Codigo As String = "") As List(Of MFDItensCadastradosBO)
        ' The DAL is created fresh on each call and holds no state between calls.
        Dim MFDItensCadastradosDAL As IMFDItensCadastradosDAL = FabricaDeDados.FabricarMFDItensCadastradosDAL()
        ' Starts as Nothing so the Finally block can tell whether a reader was ever returned.
        Dim _DBDataReader As Common.DbDataReader = Nothing

        Dim _ListaMFDItensCadastrados As New List(Of MFDItensCadastradosBO)

        Try
            ' The connection must be open before the permission check, because _acessoPermitido
            ' loads the user through Contexto using BDados.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' An empty Codigo is passed straight to the DAL; how it filters on that value is
            ' decided there.
            _DBDataReader = MFDItensCadastradosDAL._consultar(BDados, Codigo)

            While _DBDataReader.Read
                Dim _MFDItensCadastradosBO As New MFDItensCadastradosBO(BDados)
                With _MFDItensCadastradosBO

                    ' Each column is checked for DBNull before the cast, because CType on
                    ' DBNull.Value would throw. For example, a row with Descricao NULL and
                    ' No_CheckSum 17 yields Descricao "" and NoCheckSum 17.
                    If Not _DBDataReader("Codigo") Is System.DBNull.Value Then
                        .Codigo = CType(_DBDataReader("Codigo"), String)
                    Else
                        .Codigo = String.Empty
                    End If
                    If Not _DBDataReader("Descricao") Is System.DBNull.Value Then
                        .Descricao = CType(_DBDataReader("Descricao"), String)
                    Else
                        .Descricao = String.Empty
                    End If
                    If Not _DBDataReader("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = CType(_DBDataReader("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not _DBDataReader("IDCodigoItem") Is System.DBNull.Value Then
                        .IDCodigoItem = CType(_DBDataReader("IDCodigoItem"), Int32)
                    Else
                        .IDCodigoItem = 0
                    End If
                    If Not _DBDataReader("UnidMedida") Is System.DBNull.Value Then
                        .UnidMedida = CType(_DBDataReader("UnidMedida"), String)
                    Else
                        .UnidMedida = String.Empty
                    End If
                    If Not _DBDataReader("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = CType(_DBDataReader("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ' An empty result set leaves the list empty rather than Nothing, so callers can
                ' loop over it without a null check.
                _ListaMFDItensCadastrados.Add(_MFDItensCadastradosBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure alike, including when the permission check throws
            ' before any reader exists. That is why the reader is tested for Nothing before it is
            ' closed.
            BDados.FecharConexao()
            If _DBDataReader IsNot Nothing Then
                _DBDataReader.Close()
            End If
        End Try

        Return _ListaMFDItensCadastrados

    End Function


    ''' <summary>
    ''' Function Obter MFDItensCadastrados
    ''' </summary>
    ''' <param name="Codigo"></param>
    ''' <returns>Retorna os dados da MFDItensCadastrados</returns>
    ''' ''' <remarks>Classe de Função</remarks>
    Public Function Obter(ByRef Codigo As String) As MFDItensCadastradosBO
        ' In Visual Basic, a Nothing string also compares equal to String.Empty, so both cases
        ' throw here before the connection is opened.
        If Codigo = String.Empty Then
            Throw New Exception("Erro na consulta da MFDItensCadastrados, não foi informado o código para pesquisa")
        End If

        Dim MFDItensCadastradosDAL As IMFDItensCadastradosDAL = FabricaDeDados.FabricarMFDItensCadastradosDAL()
        Dim _DBDataReader As Common.DbDataReader
        Dim _MFDItensCadastradosBO As MFDItensCadastradosBO = Nothing

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _DBDataReader = MFDItensCadastradosDAL._obter(BDados, Codigo)
            ' Reads only the first row. When there is no match, the method returns Nothing rather
            ' than throwing.
            If _DBDataReader.Read Then

                _MFDItensCadastradosBO = New MFDItensCadastradosBO(BDados)
                With _MFDItensCadastradosBO


                    If Not _DBDataReader("Codigo") Is System.DBNull.Value Then
                        .Codigo = CType(_DBDataReader("Codigo"), String)
                    Else
                        .Codigo = String.Empty
                    End If
                    If Not _DBDataReader("Descricao") Is System.DBNull.Value Then
                        .Descricao = CType(_DBDataReader("Descricao"), String)
                    Else
                        .Descricao = String.Empty
                    End If
                    If Not _DBDataReader("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = CType(_DBDataReader("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not _DBDataReader("IDCodigoItem") Is System.DBNull.Value Then
                        .IDCodigoItem = CType(_DBDataReader("IDCodigoItem"), Int32)
                    Else
                        .IDCodigoItem = 0
                    End If
                    If Not _DBDataReader("UnidMedida") Is System.DBNull.Value Then
                        .UnidMedida = CType(_DBDataReader("UnidMedida"), String)
                    Else
                        .UnidMedida = String.Empty
                    End If
                    If Not _DBDataReader("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = CType(_DBDataReader("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = 0
                    End If


                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If _DBDataReader IsNot Nothing Then _DBDataReader.Close()
        End Try

        ' Nothing means no row matched Codigo; callers must check for it.
        Return _MFDItensCadastradosBO
    End Function

    ''' <summary>
    ''' Function Consultar Lista de MFDItensCadastrados
    ''' </summary>
    ''' <param name="Codigo">Optional</param>
    ''' <returns>Retorna uma lista com os dados da MFDItensCadastrados</returns>
    ''' ''' <remarks>Classe de Função</remarks>
    Friend Function _consultar(Optional ByVal Codigo As String = "") As List(Of MFDItensCadastradosBO)
        ' Same mapping as Consultar, but the connection is neither opened nor closed here. BDados
        ' must already be open, for example through the Friend constructor, and it stays open
        ' afterwards.
        Dim MFDItensCadastradosDAL As IMFDItensCadastradosDAL = FabricaDeDados.FabricarMFDItensCadastradosDAL()
        Dim _DBDataReader As Common.DbDataReader = Nothing

        Dim _ListaMFDItensCadastrados As New List(Of MFDItensCadastradosBO)

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _DBDataReader = MFDItensCadastradosDAL._consultar(BDados, Codigo)

            While _DBDataReader.Read
                Dim _MFDItensCadastradosBO As New MFDItensCadastradosBO(BDados)
                With _MFDItensCadastradosBO

                    If Not _DBDataReader("Codigo") Is System.DBNull.Value Then
                        .Codigo = CType(_DBDataReader("Codigo"), String)
                    Else
                        .Codigo = String.Empty
                    End If
                    If Not _DBDataReader("Descricao") Is System.DBNull.Value Then
                        .Descricao = CType(_DBDataReader("Descricao"), String)
                    Else
                        .Descricao = String.Empty
                    End If
                    If Not _DBDataReader("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = CType(_DBDataReader("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not _DBDataReader("IDCodigoItem") Is System.DBNull.Value Then
                        .IDCodigoItem = CType(_DBDataReader("IDCodigoItem"), Int32)
                    Else
                        .IDCodigoItem = 0
                    End If
                    If Not _DBDataReader("UnidMedida") Is System.DBNull.Value Then
                        .UnidMedida = CType(_DBDataReader("UnidMedida"), String)
                    Else
                        .UnidMedida = String.Empty
                    End If
                    If Not _DBDataReader("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = CType(_DBDataReader("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                _ListaMFDItensCadastrados.Add(_MFDItensCadastradosBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally

            ' Only the reader is released. The connection belongs to the caller.
            If _DBDataReader IsNot Nothing Then
                _DBDataReader.Close()
            End If
        End Try

        Return _ListaMFDItensCadastrados

    End Function


    ''' <summary>
    ''' Function Obter MFDItensCadastrados
    ''' </summary>
    ''' <param name="Codigo"></param>
    ''' <returns>Retorna os dados da MFDItensCadastrados</returns>
    ''' ''' <remarks>Classe de Função</remarks>
    Friend Function _obter(ByRef Codigo As String) As MFDItensCadastradosBO
        ' Works like Obter without touching the connection. An empty or Nothing Codigo throws
        ' before the permission check.
        If Codigo = String.Empty Then
            Throw New Exception("Erro na consulta da MFDItensCadastrados, não foi informado o código para pesquisa")
        End If

        Dim MFDItensCadastradosDAL As IMFDItensCadastradosDAL = FabricaDeDados.FabricarMFDItensCadastradosDAL()
        Dim _DBDataReader As Common.DbDataReader
        Dim _MFDItensCadastradosBO As MFDItensCadastradosBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _DBDataReader = MFDItensCadastradosDAL._obter(BDados, Codigo)
            ' Returns Nothing when no row matches, as Obter does.
            If _DBDataReader.Read Then

                _MFDItensCadastradosBO = New MFDItensCadastradosBO(BDados)
                With _MFDItensCadastradosBO


                    If Not _DBDataReader("Codigo") Is System.DBNull.Value Then
                        .Codigo = CType(_DBDataReader("Codigo"), String)
                    Else
                        .Codigo = String.Empty
                    End If
                    If Not _DBDataReader("Descricao") Is System.DBNull.Value Then
                        .Descricao = CType(_DBDataReader("Descricao"), String)
                    Else
                        .Descricao = String.Empty
                    End If
                    If Not _DBDataReader("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = CType(_DBDataReader("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not _DBDataReader("IDCodigoItem") Is System.DBNull.Value Then
                        .IDCodigoItem = CType(_DBDataReader("IDCodigoItem"), Int32)
                    Else
                        .IDCodigoItem = 0
                    End If
                    If Not _DBDataReader("UnidMedida") Is System.DBNull.Value Then
                        .UnidMedida = CType(_DBDataReader("UnidMedida"), String)
                    Else
                        .UnidMedida = String.Empty
                    End If
                    If Not _DBDataReader("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = CType(_DBDataReader("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = 0
                    End If


                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If _DBDataReader IsNot Nothing Then _DBDataReader.Close()
        End Try

        Return _MFDItensCadastradosBO
    End Function

    ''' <summary>
    ''' Sub Salvar MFDItensCadastrados
    ''' </summary>
    ''' <param name="MFDItensCadastradosBO">Lista de MFDItensCadastrados</param>
    Public Sub Salvar(ByRef MFDItensCadastradosBO As List(Of MFDItensCadastradosBO))
        Try

            ' The connection is opened only for the permission check and closed again, so that the
            ' work below uses a connection opened inside the transaction scope.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()


            ' RequiresNew starts a separate transaction even if the caller already has an ambient
            ' one. A connection opened inside the scope can then take part in it, so all items
            ' commit or none do.
            Using _ts As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                'Fim da validação
                For Each _MFDItensCadastradosBO As MFDItensCadastradosBO In MFDItensCadastradosBO
                    ' Only objects that report changes through FoiAtualizado are written.
                    ' Unchanged items are skipped, and an empty list commits nothing.
                    If _MFDItensCadastradosBO.FoiAtualizado() Then
                        ' Each object receives this instance's BancoDeDados so that its _salvar
                        ' runs on the connection opened inside the scope.
                        _MFDItensCadastradosBO.DefinirBDados(BDados)
                        _MFDItensCadastradosBO._salvar()
                    End If
                Next

                ' If any _salvar throws, Complete is never reached, and disposing the scope at End
                ' Using rolls back every item saved so far.
                _ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Also closes the connection if the permission check fails before the scope is
            ' entered.
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Sub Salvar MFDItensCadastrados
    ''' </summary>
    ''' <param name="MFDItensCadastradosBO">objeto MFDItensCadastrados</param>
    Public Sub Salvar(ByRef MFDItensCadastradosBO As MFDItensCadastradosBO)
        ' Single-object version of the list Salvar. Unlike the list version, it saves the object
        ' without checking FoiAtualizado.
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            ' A separate transaction, so a failure in _salvar rolls back that object's write when
            ' the scope is disposed without Complete.
            Using _ts As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                'Fim da validação
                MFDItensCadastradosBO.DefinirBDados(BDados)
                MFDItensCadastradosBO._salvar()


                _ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Function Retorna um novo objeto MFDItensCadastrados
    ''' </summary>
    ''' <returns>Um novo objeto MFDItensCadastrados</returns>
    Public Function Novo() As MFDItensCadastradosBO

        ' The permission checked is "Alterar", not "Incluir", even though only a new object is
        ' returned.
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The object is tied to this BancoDeDados. Finally closes the connection after the
            ' Return value is built, so the object comes back with the connection already closed.
            Return New MFDItensCadastradosBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Function Incluir um novo objeto MFDItensCadastrados
    ''' </summary>
    ''' <param name="MFDItensCadastrados">Objeto MFDItensCadastrados</param>
    Public Function Incluir(ByRef MFDItensCadastrados As MFDItensCadastradosBO) As Int32

        ' Runs without a TransactionScope, so the insert depends only on the object's own _incluir
        ' on the open connection.
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            MFDItensCadastrados.DefinirBDados(BDados)

            ' The Int32 returned is whatever the object's _incluir reports; this method passes it
            ' through unchanged.
            Return MFDItensCadastrados._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Sub Alterar um objeto MFDItensCadastrados
    ''' </summary>
    ''' <param name="MFDItensCadastrados">Objeto MFDItensCadastrados</param>
    Public Sub Alterar(ByRef MFDItensCadastrados As MFDItensCadastradosBO)

        ' Runs without a TransactionScope; the update relies on the object's _alterar on the
        ' connection opened here.
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            MFDItensCadastrados.DefinirBDados(BDados)

            MFDItensCadastrados._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Function Excluir MFDItensCadastrados
    ''' </summary>
    ''' <param name="MFDItensCadastradosBO">Lista de MFDItensCadastrados</param>
    Public Sub Excluir(ByRef MFDItensCadastradosBO As List(Of MFDItensCadastradosBO), Optional ByVal IcSincronizando As Boolean = False)
        Try

            ' As in Salvar, the connection is opened for the permission check and closed, then
            ' reopened inside the new scope.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()


            Using _ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Every item in the list is deleted, with no change check. A failure on any item
                ' leaves Complete unreached, so all deletions in the batch roll back.
                For Each _MFDItensCadastradosBO As MFDItensCadastradosBO In MFDItensCadastradosBO
                    _MFDItensCadastradosBO.DefinirBDados(BDados)
                    _MFDItensCadastradosBO._excluir()
                Next

                _ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Function Excluir MFDItensCadastrados
    ''' </summary>
    ''' <param name="MFDItensCadastradosBO">MFDItensCadastradosBO</param>
    Public Sub Excluir(ByRef MFDItensCadastradosBO As MFDItensCadastradosBO, Optional ByVal IcSincronizando As Boolean = False)
        ' Single-object delete in its own new transaction, following the same open, check, close
        ' and reopen order as the list version.
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()


            Using _ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                MFDItensCadastradosBO.DefinirBDados(BDados)
                MFDItensCadastradosBO._excluir()


                _ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub
    'Início Validação acesso usuário ao modulo
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        ' Contexto._obterUsuario runs before the method name is examined, so an error while
        ' loading the user surfaces even for permitted methods.
        Dim icAcessoPermitido As Boolean = False
        Dim _UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' Each of the five recognised method names returns True; any other name throws instead of
        ' returning False. The callers' "If Not" branches therefore never throw for the names they
        ' pass.
        Select Case dsMetodo
            Case "Consultar"
                icAcessoPermitido = True
            Case "Incluir"
                icAcessoPermitido = True
            Case "Alterar"
                icAcessoPermitido = True
            Case "Excluir"
                icAcessoPermitido = True
            Case "Imprimir"
                icAcessoPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select

        Return icAcessoPermitido
    End Function
    Delegate Sub AndamentoMFDItensCadastradosEventHandler(ByVal DsAndamento As String)
    Public Event AndamentoMFDItensCadastrados As AndamentoMFDItensCadastradosEventHandler

    ''' <summary>
    ''' Delegates straight to the object's _incluir, with no permission check and no connection
    ''' handling. The caller must have set the object's BancoDeDados and opened the connection.
    ''' </summary>
    Friend Sub _incluir(ByRef MFDItensCadastradosBO As MFDItensCadastradosBO)

        MFDItensCadastradosBO._incluir()

    End Sub

    ''' <summary>
    ''' No item or code is passed, only the shared BancoDeDados. What gets removed is decided by the
    ''' DAL's _excluir, and the connection must already be open.
    ''' </summary>
    Friend Sub _excluir()
        Dim MFDItensCadastradosDAL As IMFDItensCadastradosDAL = FabricaDeDados.FabricarMFDItensCadastradosDAL()

        MFDItensCadastradosDAL._excluir(BDados)

    End Sub
End Class
