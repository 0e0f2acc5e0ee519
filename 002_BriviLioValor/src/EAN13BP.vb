' Business layer for product barcode records belonging to a user-person. It reads them through a
' data-access object from FabricaDeDados and maps each result row into an EAN13BO. Saving,
' inserting, changing and deleting work by handing each EAN13BO the shared BancoDeDados and
' calling its own persistence methods. Public methods open the connection themselves and close it
' in Finally, while the Friend methods starting with an underscore expect the caller to have
' opened it already. Every query and write passes through _acessoPermitido first, and batch saves
' and deletes run in a new TransactionScope so a list commits as a whole or not at all.
Imports System.Transactions
Imports BriviLio.Valor.Comum


Public Class EAN13BP

    'Instancia para o componente de bando de dados.
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Passed to Contexto._obterUsuario during each permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' Refuses construction, because a database component cannot be chosen without a module.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe EAN13BP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Each listed module builds a BancoDeDados for that same module with an empty second argument;
    ''' a module value not listed here leaves _BDados as Nothing.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema,
                      ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.BAN
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.BAN, "")
            Case Enumerador.ModuloSistema.CAD
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.CAD, "")
            Case Enumerador.ModuloSistema.CAR
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.CAR, "")
            Case Enumerador.ModuloSistema.CNT
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.CNT, "")
            Case Enumerador.ModuloSistema.FAT
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.FAT, "")
            Case Enumerador.ModuloSistema.ADM
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ADM, "")
            Case Enumerador.ModuloSistema.CIA
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.CIA, "")
            Case Enumerador.ModuloSistema.CTR
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.CTR, "")
            Case Enumerador.ModuloSistema.MFE
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.MFE, "")
        End Select

        Me._usuarioVO = UsuarioVO

    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados the caller already holds, so this instance shares its connection state
    ''' instead of creating its own.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados,
                       ByRef UsuarioVO As UsuarioVO)

        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO

    End Sub

    Public ReadOnly Property BDados As BancoDeDados
        Get
            BDados = _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            usuarioVO = _usuarioVO
        End Get
    End Property

    Public Event AndamentoEAN13(ByVal DsAndamento As String)

    ''' <summary>
    ''' Defaults of empty string and zero are passed straight to the DAL, which decides how they
    ''' filter. The result is an empty list, never Nothing, when no row comes back.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdCodBarras As String = "",
                              Optional ByVal CdPessoaUsuaria As Integer = 0,
                              Optional ByVal CdProduto As Integer = 0) As List(Of EAN13BO)

        Dim fabrica As IEAN13DAL = FabricaDeDados.FabricarEAN13DAL()
        Dim _resultadoDB As System.Data.Common.DbDataReader = Nothing
        Dim _lista As New List(Of EAN13BO)
        Try

            ' Opened before the permission check because that check loads the user through BDados.
            Me.BDados.AbrirConexao()

            If Not (_acessoPermitido("Consultar")) Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            _resultadoDB = fabrica._consultar(Me.BDados, CdCodBarras,
                                              CdPessoaUsuaria,
                                              CdProduto)

            While _resultadoDB.Read

                ' Each row gets its own EAN13BO bound to the same BancoDeDados, so later saves
                ' from the object reuse this connection component.
                Dim CdCodBarrasObjeto As New EAN13BO(Me.BDados)

                With CdCodBarrasObjeto
                    ' Every column falls back on DBNull: text to String.Empty, numbers to 0 and
                    ' the flag to False. A row with a null Cd_Produto therefore arrives as
                    ' CdProduto = 0.
                    If Not _resultadoDB("Cd_CodBarras") Is DBNull.Value Then
                        .CdCodBarras = _resultadoDB("Cd_CodBarras")
                    Else
                        .CdCodBarras = String.Empty
                    End If
                    If Not _resultadoDB("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = _resultadoDB("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not _resultadoDB("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = _resultadoDB("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If
                    If Not _resultadoDB("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = _resultadoDB("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not _resultadoDB("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = _resultadoDB("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                _lista.Add(CdCodBarrasObjeto)

            End While

        Catch ex As Exception

            ' Rethrows the error to the caller; the Finally block still closes the connection and
            ' the reader.
            Throw ex

        Finally

            ' Runs on success and on error, so the connection is never left open by this method.
            Me.BDados.FecharConexao()

            If _resultadoDB IsNot Nothing Then
                _resultadoDB.Close()
            End If

        End Try

        Consultar = _lista

    End Function

    Public Function Obter(ByRef CdCodBarras As String,
                          ByRef CdPessoaUsuaria As Integer,
                          ByRef CdProduto As Integer
                         ) As EAN13BO


        ' Rejects the call only when all three keys are empty or zero. For example ("", 0, 7)
        ' passes and searches by product 7, while ("", 0, 0) throws.
        If CdCodBarras = String.Empty And (CdPessoaUsuaria = 0) And (CdProduto = 0) Then Throw New Exception("Erro na consulta da EAN13, não foi informado o código para pesquisa")

        Dim fabrica As IEAN13DAL = FabricaDeDados.FabricarEAN13DAL()
        Dim _resultadoDB As System.Data.Common.DbDataReader
        Dim CdCodBarrasObjeto As EAN13BO = Nothing

        Try

            Me.BDados.AbrirConexao()

            If Not (_acessoPermitido("Consultar")) Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            _resultadoDB = fabrica._obter(Me.BDados, CdCodBarras, CdPessoaUsuaria, CdProduto)

            ' Reads only the first row; when the DAL returns no rows, the result stays Nothing.
            If (_resultadoDB.Read) Then

                CdCodBarrasObjeto = New EAN13BO(Me.BDados)

                With CdCodBarrasObjeto
                    If Not _resultadoDB("Cd_CodBarras") Is DBNull.Value Then
                        .CdCodBarras = _resultadoDB("Cd_CodBarras")
                    Else
                        .CdCodBarras = String.Empty
                    End If
                    If Not _resultadoDB("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = _resultadoDB("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not _resultadoDB("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = _resultadoDB("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If
                    If Not _resultadoDB("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = _resultadoDB("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not _resultadoDB("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = _resultadoDB("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If

        Catch ex As Exception

            Throw ex

        Finally

            Me.BDados.FecharConexao()

            If _resultadoDB IsNot Nothing Then
                _resultadoDB.Close()
            End If


        End Try

        Obter = CdCodBarrasObjeto

    End Function

    ''' <summary>
    ''' Same mapping as Consultar but without opening or closing the connection, so the caller must
    ''' already have BDados open, and it stays open afterwards.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdCodBarras As String = "",
                               Optional ByVal CdPessoaUsuaria As Integer = 0,
                               Optional ByVal CdProduto As Integer = 0) As List(Of EAN13BO)

        Dim fabrica As IEAN13DAL = FabricaDeDados.FabricarEAN13DAL()
        Dim _resultadoDB As System.Data.Common.DbDataReader = Nothing
        Dim _lista As New List(Of EAN13BO)

        Try

            If Not (_acessoPermitido("Consultar")) Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            _resultadoDB = fabrica._consultar(Me.BDados, CdCodBarras,
                                              CdPessoaUsuaria,
                                              CdProduto)

            While _resultadoDB.Read

                Dim CdCodBarrasObjeto As New EAN13BO(Me.BDados)

                With CdCodBarrasObjeto
                    If Not _resultadoDB("Cd_CodBarras") Is DBNull.Value Then
                        .CdCodBarras = _resultadoDB("Cd_CodBarras")
                    Else
                        .CdCodBarras = String.Empty
                    End If
                    If Not _resultadoDB("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = _resultadoDB("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not _resultadoDB("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = _resultadoDB("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If
                    If Not _resultadoDB("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = _resultadoDB("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not _resultadoDB("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = _resultadoDB("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                _lista.Add(CdCodBarrasObjeto)

            End While

        Catch ex As Exception

            Throw ex

        Finally

            ' Only the reader is closed here; the connection belongs to the caller.
            If _resultadoDB IsNot Nothing Then
                _resultadoDB.Close()
            End If

        End Try

        Return _lista

    End Function

    ''' <summary>
    ''' Connection-less counterpart of Obter, with the same all-empty guard and the same Nothing
    ''' result when no row matches.
    ''' </summary>
    Friend Function _obter(ByRef CdCodBarras As String,
                           ByRef CdPessoaUsuaria As Integer,
                           ByRef CdProduto As Integer
                          ) As EAN13BO


        If CdCodBarras = String.Empty And (CdPessoaUsuaria = 0) And (CdProduto = 0) Then Throw New Exception("Erro na consulta da EAN13, não foi informado o código para pesquisa")

        Dim fabrica As IEAN13DAL = FabricaDeDados.FabricarEAN13DAL()
        Dim _resultadoDB As System.Data.Common.DbDataReader
        Dim CdCodBarrasObjeto As EAN13BO = Nothing

        Try

            If Not (_acessoPermitido("Consultar")) Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            _resultadoDB = fabrica._obter(Me.BDados, CdCodBarras, CdPessoaUsuaria, CdProduto)

            If (_resultadoDB.Read) Then

                CdCodBarrasObjeto = New EAN13BO(Me.BDados)

                With CdCodBarrasObjeto
                    If Not _resultadoDB("Cd_CodBarras") Is DBNull.Value Then
                        .CdCodBarras = _resultadoDB("Cd_CodBarras")
                    Else
                        .CdCodBarras = String.Empty
                    End If
                    If Not _resultadoDB("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = _resultadoDB("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not _resultadoDB("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = _resultadoDB("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If
                    If Not _resultadoDB("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = _resultadoDB("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not _resultadoDB("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = _resultadoDB("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If

        Catch ex As Exception

            Throw ex

        Finally

            If _resultadoDB IsNot Nothing Then
                _resultadoDB.Close()
            End If

        End Try

        Return CdCodBarrasObjeto

    End Function

    ''' <summary>
    ''' Saves a batch in one new transaction, with the permission check done on a separate
    ''' connection opening outside that transaction.
    ''' </summary>
    Public Sub Salvar(ByRef EAN13BO As List(Of EAN13BO))

        Try

            Me.BDados.AbrirConexao()

            If Not (_acessoPermitido("Alterar")) Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            ' Closed before the scope starts so the next opening happens inside the new ambient
            ' transaction.
            Me.BDados.FecharConexao()

            ' RequiresNew starts an independent transaction even if the caller already has one.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                For Each CdCodBarras As EAN13BO In EAN13BO
                    ' Only items whose FoiAtualizado is true are written; unchanged items are
                    ' skipped and keep their own BancoDeDados.
                    If CdCodBarras.FoiAtualizado Then
                        CdCodBarras.DefinirBDados(Me.BDados)
                        CdCodBarras._salvar()
                    End If
                Next

                ' Marks the scope to commit. If any _salvar throws, the Using block is left
                ' without Complete and every item already written in the loop is rolled back
                ' together.
                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-item save in its own transaction; unlike the list overload, it calls _salvar without
    ''' looking at FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef EAN13BO As EAN13BO)

        Try

            Me.BDados.AbrirConexao()

            If Not (_acessoPermitido("Alterar")) Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            Me.BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                EAN13BO.DefinirBDados(Me.BDados)

                EAN13BO._salvar()
                ts.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Checks insert permission and returns an empty EAN13BO bound to BDados; the Finally block
    ''' closes the connection after the new object is created.
    ''' </summary>
    Public Function Novo() As EAN13BO

        Try

            Me.BDados.AbrirConexao()

            If Not (_acessoPermitido("Incluir")) Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            Return New EAN13BO(Me.BDados)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Inserts without a TransactionScope, on the connection opened here, and returns whatever
    ''' integer _incluir produces.
    ''' </summary>
    Public Function Incluir(ByRef EAN13 As EAN13BO) As Integer

        Try

            Me.BDados.AbrirConexao()

            If Not (_acessoPermitido("Incluir")) Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

            EAN13.DefinirBDados(Me.BDados)
            Return EAN13._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Updates one record on the connection opened here, with no TransactionScope, then closes it
    ''' in Finally.
    ''' </summary>
    Public Sub Alterar(ByRef EAN13 As EAN13BO)

        Try

            Me.BDados.AbrirConexao()

            If Not (_acessoPermitido("Alterar")) Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            EAN13.DefinirBDados(Me.BDados)
            EAN13._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, all inside one new
    ''' transaction, so a failure on one item rolls back the earlier deletions.
    ''' </summary>
    Public Sub Excluir(ByRef EAN13BO As List(Of EAN13BO), Optional ByVal IcSincronizando As Boolean = False)
        Try

            Me.BDados.AbrirConexao()

            If Not (_acessoPermitido("Excluir")) Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")


            Me.BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                For Each CdCodBarras As EAN13BO In EAN13BO
                    CdCodBarras.DefinirBDados(Me.BDados)

                    CdCodBarras._excluir()
                Next

                ts.Complete()
            End Using


        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item delete following the same check, close, reopen-in-scope order as the list
    ''' overload.
    ''' </summary>
    Public Sub Excluir(ByRef EAN13BO As EAN13BO, Optional ByVal IcSincronizando As Boolean = False)
        Try

            Me.BDados.AbrirConexao()

            If Not (_acessoPermitido("Excluir")) Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            Me.BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                EAN13BO.DefinirBDados(Me.BDados)

                EAN13BO._excluir()

                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the user through Contexto first, which needs an open connection; that is why every
    ''' public caller opens BDados before calling this.
    ''' </summary>
    Private Overloads Function _acessoPermitido(ByVal dsMetodo As String) As Boolean


        Dim usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' Starts as False, but each named case below sets True and any other name throws, so the
        ' method returns True or raises an error.
        _acessoPermitido = False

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
                ' For example "Imprimir" returns True, while a name such as "Listar" reaches this
                ' line and throws with the method name in the message.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

    End Function

    ''' <summary>
    ''' Opens the connection around _obterGTIN and closes it in Finally after the returned string
    ''' has been computed.
    ''' </summary>
    Public Function ObterGTIN(ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer) As String
        Try

            Me.BDados.AbrirConexao()

            Return _obterGTIN(CdPessoaUsuaria:=CdPessoaUsuaria, CdProduto:=CdProduto)

        Catch ex As Exception
            Throw ex
        Finally

            Me.BDados.FecharConexao()

        End Try
    End Function
    ''' <summary>
    ''' Requires the caller to have BDados open. It is stricter than _obter: both keys must be
    ''' non-zero, so (5, 0) or (0, 12) throws, and only a pair such as (5, 12) reaches the DAL.
    ''' </summary>
    Friend Function _obterGTIN(ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer) As String

        If (CdPessoaUsuaria = 0 OrElse CdProduto = 0) Then Throw New Exception("Erro na consulta da EAN13, não foi informado o código para pesquisa")

        Dim fabrica As IEAN13DAL = FabricaDeDados.FabricarEAN13DAL()

        Return fabrica._obterGTIN(Me.BDados, CdPessoaUsuaria, CdProduto)

    End Function

End Class
