' Provides business-layer access to pump (Bomba) records for one system module on behalf of one
' user, with the BancoDeDados and UsuarioVO supplied at construction and shared by every method.
' Each public method follows the same sequence: open the connection, check the permission named
' for the operation through _acessoPermitido, do the work, then close the connection in Finally.
' Reads go through an IBombaDAL obtained from FabricaDeDados, and rows become BombaBO objects
' bound to the same BancoDeDados. Writes hand the connection to each BombaBO through DefinirBDados
' and call its own _salvar, _incluir, _alterar or _excluir. The Friend _consultar and _obter skip
' opening and closing, so their caller must already hold an open connection.
Imports BriviLio.Valor.Comum
Public Class BombaBP

    Private _BDados As BancoDeDados
    Private _usuarioVO As UsuarioVO
    ''' <summary>
    ''' Always throws, so no instance can exist without a module and user; callers must use one of
    ''' the other constructors.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe BombaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module builds a BancoDeDados with that same enum value and an empty second
    ''' argument. A module value not listed in the Select leaves _BDados as Nothing, and any later
    ''' method that calls BDados.AbrirConexao then fails with a NullReferenceException.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Valor
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Valor, "")
            Case Enumerador.ModuloSistema.ValorNFE
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorNFE, "")
            Case Enumerador.ModuloSistema.ValorCTE
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorCTE, "")
            Case Enumerador.ModuloSistema.valorNFSe
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.valorNFSe, "")
            Case Enumerador.ModuloSistema.ValorMDFE
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorMDFE, "")
            Case Enumerador.ModuloSistema.ValorCTeOS
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorCTeOS, "")
            Case Enumerador.ModuloSistema.ValorNFCe
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorNFCe, "")
            Case Enumerador.ModuloSistema.ValorEscruturador
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorEscruturador, "")
            Case Enumerador.ModuloSistema.gVARE
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.gVARE, "")
            Case Enumerador.ModuloSistema.Distribuidor
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Distribuidor, "")
            Case Enumerador.ModuloSistema.DWValor
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.DWValor, "")
        End Select

        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados supplied by the caller instead of creating one, so this instance works
    ''' on that caller's connection object.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

    Public Event AndamentoBomba(ByVal DsAndamento As String)
    Private _idConexaoCarregada As Integer
    ''' <summary>
    ''' A zero or empty-string argument is the default for every filter and is passed unchanged to
    ''' the DAL, which decides how each filter narrows the query. If the reader has no rows, the
    ''' result is an empty list, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdBomba As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdModeloBomba As Integer = 0, Optional ByVal NmModeloBomba As String = "", Optional ByVal NmProduto As String = "") As List(Of BombaBO)
        Dim BombaDal As IBombaDAL = FabricaDeDados.FabricarBombaDAL
        Dim DtrResultado As Common.DbDataReader = Nothing
        Dim objListaBombaBO = New List(Of BombaBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through Contexto using this same BDados.
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            DtrResultado = BombaDal._consultar(Me.BDados, CdBomba, CdPessoaUsuaria, CdModeloBomba, NmModeloBomba, NmProduto)
            While DtrResultado.Read
                ' Each BombaBO receives the shared BDados, so objects returned from here can later
                ' be saved or deleted without rebinding, although Salvar and Excluir rebind them
                ' anyway.
                Dim objBombaBO As New BombaBO(Me.BDados) 'Popula no construtor da bo a Bomba do usuário
                With objBombaBO
                    ' A NULL column becomes a neutral value: 0 for codes and checksums,
                    ' String.Empty for texts and False for Ic_Sincronizado. For example, a row
                    ' with Ds_SerieBomba NULL and Cd_Bomba 7 yields CdBomba 7 and DsSerieBomba "".
                    If Not DtrResultado("Cd_Bomba") Is DBNull.Value Then .CdBomba = DtrResultado("Cd_Bomba") Else .CdBomba = 0
                    If Not DtrResultado("Cd_ModeloBomba") Is DBNull.Value Then .CdModeloBomba = DtrResultado("Cd_ModeloBomba") Else .CdModeloBomba = 0
                    If Not DtrResultado("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = DtrResultado("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not DtrResultado("Ds_SerieBomba") Is DBNull.Value Then .DsSerieBomba = DtrResultado("Ds_SerieBomba") Else .DsSerieBomba = String.Empty
                    If Not DtrResultado("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = DtrResultado("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not DtrResultado("No_ChecksumPAF") Is DBNull.Value Then .NoChecksumPAF = DtrResultado("No_ChecksumPAF") Else .NoChecksumPAF = 0
                    If Not DtrResultado("Ds_ModeloBomba") Is DBNull.Value Then .DsModeloBomba = DtrResultado("Ds_ModeloBomba") Else .DsModeloBomba = String.Empty
                    If Not DtrResultado("No_CheckSum") Is DBNull.Value Then .NoCheckSum = DtrResultado("No_CheckSum") Else .NoCheckSum = 0
                End With
                objListaBombaBO.Add(objBombaBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on any exception, including a failed permission check, so the
            ' connection is closed even when no reader was obtained; the reader is closed only if
            ' the DAL call returned one.
            Me.BDados.FecharConexao()
            If DtrResultado IsNot Nothing Then
                DtrResultado.Close()
            End If
        End Try
        Return objListaBombaBO
    End Function

    Public Function Obter(ByRef CdBomba As Integer, ByRef CdPessoaUsuaria As Integer) As BombaBO
        ' Uses And, so both operands are evaluated and the call is rejected only when both codes
        ' are zero; CdBomba 5 with CdPessoaUsuaria 0 is accepted and passed to the DAL.
        If CdBomba = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da Bomba, não foi informado o código para pesquisa")
        End If

        Dim BombaDal As IBombaDAL = FabricaDeDados.FabricarBombaDAL
        Dim DtrResultado As Common.DbDataReader
        Dim objBombaBO As BombaBO = Nothing
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            DtrResultado = BombaDal._obter(Me.BDados, CdBomba, CdPessoaUsuaria)
            ' Only the first row is read. If there are no rows, objBombaBO stays Nothing and the
            ' caller receives Nothing instead of an exception.
            If DtrResultado.Read Then
                Dim objNovaBombaBO As New BombaBO(Me.BDados)
                With objNovaBombaBO
                    If Not DtrResultado("Cd_Bomba") Is DBNull.Value Then .CdBomba = DtrResultado("Cd_Bomba") Else .CdBomba = 0
                    If Not DtrResultado("Cd_ModeloBomba") Is DBNull.Value Then .CdModeloBomba = DtrResultado("Cd_ModeloBomba") Else .CdModeloBomba = 0
                    If Not DtrResultado("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = DtrResultado("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not DtrResultado("Ds_SerieBomba") Is DBNull.Value Then .DsSerieBomba = DtrResultado("Ds_SerieBomba") Else .DsSerieBomba = String.Empty
                    If Not DtrResultado("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = DtrResultado("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not DtrResultado("No_ChecksumPAF") Is DBNull.Value Then .NoChecksumPAF = DtrResultado("No_ChecksumPAF") Else .NoChecksumPAF = 0
                    If Not DtrResultado("Ds_ModeloBomba") Is DBNull.Value Then .DsModeloBomba = DtrResultado("Ds_ModeloBomba") Else .DsModeloBomba = String.Empty
                    If Not DtrResultado("No_CheckSum") Is DBNull.Value Then .NoCheckSum = DtrResultado("No_CheckSum") Else .NoCheckSum = 0
                End With
                objBombaBO = objNovaBombaBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If DtrResultado IsNot Nothing Then
                DtrResultado.Close()
            End If
        End Try
        Return objBombaBO
    End Function

    ''' <summary>
    ''' Same reading and NULL mapping as Consultar, but it never opens or closes BDados. It is meant
    ''' for code in the same assembly that already has the connection open. Only the reader is
    ''' closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdBomba As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdModeloBomba As Integer = 0, Optional ByVal NmModeloBomba As String = "", Optional ByVal NmProduto As String = "") As List(Of BombaBO)
        Dim BombaDal As IBombaDAL = FabricaDeDados.FabricarBombaDAL
        Dim DtrResultado As Common.DbDataReader = Nothing
        Dim objListaBombaBO = New List(Of BombaBO)
        Try
            'Verifica se possui permissao para consultar os abastecimentos, caso não tenha permissao é disparado um ErroGenericoException
            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            DtrResultado = BombaDal._consultar(Me.BDados, CdBomba, CdPessoaUsuaria, CdModeloBomba, NmModeloBomba, NmProduto)
            While DtrResultado.Read
                'Popula no construtor da bo a Bomba do usuário, e delega para a lista de BO
                Dim objBombaBO As New BombaBO(Me.BDados)
                With objBombaBO
                    If Not DtrResultado("Cd_Bomba") Is DBNull.Value Then .CdBomba = DtrResultado("Cd_Bomba") Else .CdBomba = 0
                    If Not DtrResultado("Cd_ModeloBomba") Is DBNull.Value Then .CdModeloBomba = DtrResultado("Cd_ModeloBomba") Else .CdModeloBomba = 0
                    If Not DtrResultado("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = DtrResultado("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not DtrResultado("Ds_SerieBomba") Is DBNull.Value Then .DsSerieBomba = DtrResultado("Ds_SerieBomba") Else .DsSerieBomba = String.Empty
                    If Not DtrResultado("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = DtrResultado("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not DtrResultado("No_ChecksumPAF") Is DBNull.Value Then .NoChecksumPAF = DtrResultado("No_ChecksumPAF") Else .NoChecksumPAF = 0
                    If Not DtrResultado("Ds_ModeloBomba") Is DBNull.Value Then .DsModeloBomba = DtrResultado("Ds_ModeloBomba") Else .DsModeloBomba = String.Empty
                    If Not DtrResultado("No_CheckSum") Is DBNull.Value Then .NoCheckSum = DtrResultado("No_CheckSum") Else .NoCheckSum = 0
                End With
                objListaBombaBO.Add(objBombaBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally

            If DtrResultado IsNot Nothing Then
                DtrResultado.Close()
            End If
        End Try
        Return objListaBombaBO
    End Function
    ''' <summary>
    ''' Same lookup as Obter without opening or closing BDados. The caller must have opened the
    ''' connection, because both the permission check and the DAL use it. It returns Nothing when no
    ''' row matches.
    ''' </summary>
    Friend Function _obter(ByRef CdBomba As Integer, ByRef CdPessoaUsuaria As Integer) As BombaBO
        If CdBomba = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da Bomba, não foi informado o código para pesquisa")
        End If

        Dim BombaDal As IBombaDAL = FabricaDeDados.FabricarBombaDAL
        Dim DtrResultado As Common.DbDataReader
        Dim objBombaBO As BombaBO = Nothing
        Try
            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            DtrResultado = BombaDal._obter(Me.BDados, CdBomba, CdPessoaUsuaria)
            If DtrResultado.Read Then
                Dim objNovaBombaBO As New BombaBO(Me.BDados)
                With objNovaBombaBO
                    If Not DtrResultado("Cd_Bomba") Is DBNull.Value Then .CdBomba = DtrResultado("Cd_Bomba") Else .CdBomba = 0
                    If Not DtrResultado("Cd_ModeloBomba") Is DBNull.Value Then .CdModeloBomba = DtrResultado("Cd_ModeloBomba") Else .CdModeloBomba = 0
                    If Not DtrResultado("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = DtrResultado("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not DtrResultado("Ds_SerieBomba") Is DBNull.Value Then .DsSerieBomba = DtrResultado("Ds_SerieBomba") Else .DsSerieBomba = String.Empty
                    If Not DtrResultado("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = DtrResultado("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not DtrResultado("No_ChecksumPAF") Is DBNull.Value Then .NoChecksumPAF = DtrResultado("No_ChecksumPAF") Else .NoChecksumPAF = 0
                    If Not DtrResultado("Ds_ModeloBomba") Is DBNull.Value Then .DsModeloBomba = DtrResultado("Ds_ModeloBomba") Else .DsModeloBomba = String.Empty
                    If Not DtrResultado("No_CheckSum") Is DBNull.Value Then .NoCheckSum = DtrResultado("No_CheckSum") Else .NoCheckSum = 0
                End With
                objBombaBO = objNovaBombaBO
            End If
        Catch ex As Exception
            Throw ex
        Finally

            If DtrResultado IsNot Nothing Then
                DtrResultado.Close()
            End If
        End Try
        Return objBombaBO
    End Function

    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is True; unchanged items are skipped. All the saves
    ''' share one RequiresNew scope, so Complete is reached only if every save succeeds. An
    ''' exception from any item leaves the scope incomplete, and disposing it rolls back the earlier
    ''' saves.
    ''' </summary>
    Public Sub Salvar(ByRef BombaBO As List(Of BombaBO))
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection used for the permission check is closed here and reopened inside the
            ' TransactionScope, so the writes run on a connection opened while the new ambient
            ' transaction is active.
            Me.BDados.FecharConexao()
            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each objBombaBO In BombaBO
                    If objBombaBO.FoiAtualizado Then
                        ' Rebinds each object to this instance's BDados, even if it was loaded
                        ' through another instance, so _salvar runs on the connection opened
                        ' inside the scope.
                        objBombaBO.DefinirBDados(Me.BDados)
                        objBombaBO._salvar()
                    End If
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
    ''' Unlike the list overload, this one does not test FoiAtualizado; the object is always passed
    ''' to _salvar inside its own RequiresNew scope.
    ''' </summary>
    Public Sub Salvar(ByRef BombaBO As BombaBO)
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                BombaBO.DefinirBDados(Me.BDados)
                BombaBO._salvar()
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Requires the "Incluir" permission and returns an unsaved BombaBO bound to BDados. The
    ''' Finally block closes the connection after the return value is built, so the object is handed
    ''' back with its connection closed.
    ''' </summary>
    Public Function Novo() As BombaBO
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New BombaBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever Integer BombaBO._incluir produces. No TransactionScope is created here, so
    ''' the insert runs on the connection opened above, under whatever ambient transaction the
    ''' caller may have.
    ''' </summary>
    Public Function Incluir(ByRef Bomba As BombaBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            Bomba.DefinirBDados(Me.BDados)
            Return Bomba._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates a single object through BombaBO._alterar on the connection opened above, without a
    ''' TransactionScope of its own, unlike Salvar.
    ''' </summary>
    Public Sub Alterar(ByRef Bomba As BombaBO)
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Bomba.DefinirBDados(Me.BDados)
            Bomba._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Every item in the list is deleted, with no FoiAtualizado filter. All deletes share one
    ''' RequiresNew scope, so a failure on any item prevents Complete and rolls back the deletes
    ''' already made in that scope.
    ''' </summary>
    Public Sub Excluir(ByRef BombaBO As List(Of BombaBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            ' The permission check ran on a connection opened outside the scope; that connection
            ' was closed above and is reopened below so the deletes run inside the new
            ' transaction.
            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each objBombaBO In BombaBO
                    objBombaBO.DefinirBDados(Me.BDados)
                    objBombaBO._excluir()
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
    ''' Single-object form of the list Excluir: it checks the "Excluir" permission on a connection
    ''' opened outside the scope, then deletes through BombaBO._excluir inside its own RequiresNew
    ''' scope.
    ''' </summary>
    Public Sub Excluir(ByRef BombaBO As BombaBO, Optional ByVal IcSincronizando As Boolean = False)

        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                BombaBO.DefinirBDados(Me.BDados)
                BombaBO._excluir()
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Each recognized operation name returns True and any other string throws
    ''' ErroGenericoException, so for the names used in this class the result is True unless the
    ''' user lookup itself throws. Names are compared case-sensitively by Select Case: "consultar"
    ''' would fall to Case Else and throw.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim acessoPermitido As Boolean = False
        ' The user is loaded through Contexto on each call using BDados, so every caller must open
        ' the connection before asking for permission.
        Dim UsuarioFiltroBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                acessoPermitido = True
            Case "Incluir"
                acessoPermitido = True
            Case "Alterar"
                acessoPermitido = True
            Case "Excluir"
                acessoPermitido = True
            Case "Impremir"
                acessoPermitido = True
            Case Else
                ' The message is built from the requested operation name, for example "Exportar"
                ' produces the text ending with "Exportar procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return acessoPermitido

    End Function
End Class
