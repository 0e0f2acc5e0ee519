' Business-layer access to records that link a person-user code, an NFe key and an MDFe number.
' Reads go through the data-access object built by FabricaDeDados, and each reader row becomes an
' NfeMDFeBO whose DBNull columns are replaced by 0, Decimal.Zero or String.Empty. Public methods
' open the connection held in _BDados, run _acessoPermitido, do their work and close the
' connection in Finally. The Friend methods _consultar and _obter skip opening and closing so a
' caller that already holds an open BancoDeDados can reuse it. Salvar and Excluir check permission
' first, then reopen the connection inside a new TransactionScope and hand the shared BancoDeDados
' to each NfeMDFeBO through DefinirBDados before calling its own persistence method.
Imports System.Transactions
Imports System.Transactions.TransactionScopeOption

Public Class NfeMDFeBP
    ''' <summary>
    ''' Shared by every method and passed to each NfeMDFeBO created or saved here, so all of them
    ''' use one connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As Comum.UsuarioVO

    Public Sub New()
        ' Always throws, so an instance can only be built with a module and a user, or from an
        ' existing BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe NfeMDFeBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module gets a BancoDeDados for that same module with an empty second argument. A
    ''' module value not listed in the Select leaves _BDados as Nothing.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.BPBancoDeDados
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BPBancoDeDados, "")
            Case Comum.Enumerador.ModuloSistema.BPValorEscritorio
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BPValorEscritorio, "")
            Case Comum.Enumerador.ModuloSistema.SBValorCadastro
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SBValorCadastro, "")
            Case Comum.Enumerador.ModuloSistema.SBValorFinanceiro
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SBValorFinanceiro, "")
            Case Comum.Enumerador.ModuloSistema.SBValorTributos
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SBValorTributos, "")
            Case Comum.Enumerador.ModuloSistema.SBGeradorCTe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SBGeradorCTe, "")
            Case Comum.Enumerador.ModuloSistema.SBValorEstoque
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SBValorEstoque, "")
            Case Comum.Enumerador.ModuloSistema.SBValorProducao
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SBValorProducao, "")
            Case Comum.Enumerador.ModuloSistema.SBValorPontoDeVenda
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SBValorPontoDeVenda, "")
            Case Comum.Enumerador.ModuloSistema.SBValorPosto
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SBValorPosto, "")
        End Select

        ' Kept so _acessoPermitido can resolve the current user through Contexto on each call.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados that another class in the assembly already owns, which pairs with
    ''' _consultar and _obter that expect the caller to manage the connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Delegate Sub AndamentoNfeMDFeEventHandler(DsAndamento As String)
    Public Event AndamentoNfeMDFe As AndamentoNfeMDFeEventHandler

    ''' <summary>
    ''' Filters default to 0 and "" and go straight to the DAL's _consultar. Returns an empty list,
    ''' never Nothing, when no row comes back.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DsChaveNFe As String = "", Optional ByVal NoMDFe As Integer = 0) As List(Of NfeMDFeBO)
        Dim NfeMDFeDAL As INfeMDFeDAL = FabricaDeDados.FabricarNfeMDFeDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim LiNfeMDFeBO As New List(Of NfeMDFeBO)
        Try
            ' Opened before the permission check because _acessoPermitido passes BDados to
            ' Contexto._obterUsuario.
            BDados.AbrirConexao()

            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dr = NfeMDFeDAL._consultar(BDados, CdPessoaUsuaria, DsChaveNFe, NoMDFe)
            While dr.Read
                Dim NfeMDFeVO As New NfeMDFeBO(BDados)
                With NfeMDFeVO
                    ' The same eight-column mapping is repeated in Consultar, Obter, _consultar
                    ' and _obter, so adding or renaming a column means changing all four blocks.
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If dr.Item("Ds_ChaveNFe") IsNot DBNull.Value Then
                        .DsChaveNFe = CStr(dr.Item("Ds_ChaveNFe"))
                    Else
                        .DsChaveNFe = String.Empty
                    End If

                    If dr.Item("No_MDFe") IsNot DBNull.Value Then
                        .NoMDFe = CInt(dr.Item("No_MDFe"))
                    Else
                        .NoMDFe = 0
                    End If

                    If dr.Item("Vl_NFe") IsNot DBNull.Value Then
                        .VlNFe = CDec(dr.Item("Vl_NFe"))
                    Else
                        .VlNFe = Decimal.Zero
                    End If

                    If dr.Item("Cd_CidadeDescarga") IsNot DBNull.Value Then
                        .CdCidadeDescarga = CInt(dr.Item("Cd_CidadeDescarga"))
                    Else
                        .CdCidadeDescarga = 0
                    End If

                    If dr.Item("Cd_CidadeIBGEDescarga") IsNot DBNull.Value Then
                        .CdCidadeIBGEDescarga = CInt(dr.Item("Cd_CidadeIBGEDescarga"))
                    Else
                        .CdCidadeIBGEDescarga = 0
                    End If

                    If dr.Item("Nm_CidadeDescarga") IsNot DBNull.Value Then
                        .NmCidadeDescarga = CStr(dr.Item("Nm_CidadeDescarga"))
                    Else
                        .NmCidadeDescarga = String.Empty
                    End If

                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ' A new NfeMDFeBO is built per row, so list items never share state beyond the
                ' BancoDeDados they were given.
                LiNfeMDFeBO.Add(NfeMDFeVO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection is released even when the
            ' permission check or a column conversion throws.
            BDados.FecharConexao()
            ' dr is still Nothing when the permission check or the DAL call threw before
            ' assignment, hence the guard.
            If dr Is Nothing = False Then dr.Close()
        End Try

        Return LiNfeMDFeBO
    End Function

    ''' <summary>
    ''' At least one key must be given: (0, "", 0) throws, while (0, "", 15) goes on to the DAL. In
    ''' VB a Nothing string compares equal to String.Empty, so a Nothing key also counts as missing.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef DsChaveNFe As String, ByRef NoMDFe As Integer) As NfeMDFeBO
        If (CdPessoaUsuaria = 0 And DsChaveNFe = String.Empty And NoMDFe = 0) Then
            Throw New Exception("Erro na consulta da NfeMDFe, não foi informado o código para pesquisa")
        End If

        Dim NfeMDFeDAL As INfeMDFeDAL = FabricaDeDados.FabricarNfeMDFeDAL()

        ' VB starts the local as Nothing, which the Finally guard relies on when an earlier step
        ' throws.
        Dim dr As System.Data.Common.DbDataReader
        Dim NfeMDFeBO As NfeMDFeBO = Nothing

        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            dr = NfeMDFeDAL._obter(BDados, CdPessoaUsuaria, DsChaveNFe, NoMDFe)
            ' Only the first row is read. When the reader is empty, the method returns Nothing
            ' instead of throwing.
            If dr.Read = True Then
                NfeMDFeBO = New NfeMDFeBO(BDados)
                With NfeMDFeBO
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If dr.Item("Ds_ChaveNFe") IsNot DBNull.Value Then
                        .DsChaveNFe = CStr(dr.Item("Ds_ChaveNFe"))
                    Else
                        .DsChaveNFe = String.Empty
                    End If

                    If dr.Item("No_MDFe") IsNot DBNull.Value Then
                        .NoMDFe = CInt(dr.Item("No_MDFe"))
                    Else
                        .NoMDFe = 0
                    End If

                    If dr.Item("Vl_NFe") IsNot DBNull.Value Then
                        .VlNFe = CDec(dr.Item("Vl_NFe"))
                    Else
                        .VlNFe = Decimal.Zero
                    End If

                    If dr.Item("Cd_CidadeDescarga") IsNot DBNull.Value Then
                        .CdCidadeDescarga = CInt(dr.Item("Cd_CidadeDescarga"))
                    Else
                        .CdCidadeDescarga = 0
                    End If

                    If dr.Item("Cd_CidadeIBGEDescarga") IsNot DBNull.Value Then
                        .CdCidadeIBGEDescarga = CInt(dr.Item("Cd_CidadeIBGEDescarga"))
                    Else
                        .CdCidadeIBGEDescarga = 0
                    End If

                    If dr.Item("Nm_CidadeDescarga") IsNot DBNull.Value Then
                        .NmCidadeDescarga = CStr(dr.Item("Nm_CidadeDescarga"))
                    Else
                        .NmCidadeDescarga = String.Empty
                    End If

                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If dr Is Nothing = False Then dr.Close()
        End Try

        ' Callers must test for Nothing before using the result.
        Return NfeMDFeBO
    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but BDados must already be open and is left open, and only the
    ''' reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DsChaveNFe As String = "", Optional ByVal NoMDFe As Integer = 0) As List(Of NfeMDFeBO)
        Dim NfeMDFeDAL As INfeMDFeDAL = FabricaDeDados.FabricarNfeMDFeDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim LiNfeMDFeBO As New List(Of NfeMDFeBO)
        Try
            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dr = NfeMDFeDAL._consultar(BDados, CdPessoaUsuaria, DsChaveNFe, NoMDFe)
            While dr.Read
                Dim NfeMDFeVO As New NfeMDFeBO(BDados)
                With NfeMDFeVO
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If dr.Item("Ds_ChaveNFe") IsNot DBNull.Value Then
                        .DsChaveNFe = CStr(dr.Item("Ds_ChaveNFe"))
                    Else
                        .DsChaveNFe = String.Empty
                    End If

                    If dr.Item("No_MDFe") IsNot DBNull.Value Then
                        .NoMDFe = CInt(dr.Item("No_MDFe"))
                    Else
                        .NoMDFe = 0
                    End If

                    If dr.Item("Vl_NFe") IsNot DBNull.Value Then
                        .VlNFe = CDec(dr.Item("Vl_NFe"))
                    Else
                        .VlNFe = Decimal.Zero
                    End If

                    If dr.Item("Cd_CidadeDescarga") IsNot DBNull.Value Then
                        .CdCidadeDescarga = CInt(dr.Item("Cd_CidadeDescarga"))
                    Else
                        .CdCidadeDescarga = 0
                    End If

                    If dr.Item("Cd_CidadeIBGEDescarga") IsNot DBNull.Value Then
                        .CdCidadeIBGEDescarga = CInt(dr.Item("Cd_CidadeIBGEDescarga"))
                    Else
                        .CdCidadeIBGEDescarga = 0
                    End If

                    If dr.Item("Nm_CidadeDescarga") IsNot DBNull.Value Then
                        .NmCidadeDescarga = CStr(dr.Item("Nm_CidadeDescarga"))
                    Else
                        .NmCidadeDescarga = String.Empty
                    End If

                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                LiNfeMDFeBO.Add(NfeMDFeVO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If dr Is Nothing = False Then dr.Close()
        End Try

        Return LiNfeMDFeBO
    End Function

    ''' <summary>
    ''' Same key rule and single-row read as Obter, but the caller owns the connection's opening and
    ''' closing.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef DsChaveNFe As String, ByRef NoMDFe As Integer) As NfeMDFeBO
        If (CdPessoaUsuaria = 0 And DsChaveNFe = String.Empty And NoMDFe = 0) Then
            Throw New Exception("Erro na consulta da NfeMDFe, não foi informado o código para pesquisa")
        End If
        Dim NfeMDFeDAL As INfeMDFeDAL = FabricaDeDados.FabricarNfeMDFeDAL()

        Dim dr As System.Data.Common.DbDataReader
        Dim NfeMDFeBO As NfeMDFeBO = Nothing

        Try
            ' Still calls Contexto through _acessoPermitido, which needs the caller's BDados to be
            ' usable at this point.
            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dr = NfeMDFeDAL._obter(BDados, CdPessoaUsuaria, DsChaveNFe, NoMDFe)
            If dr.Read = True Then
                NfeMDFeBO = New NfeMDFeBO(BDados)
                With NfeMDFeBO
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If dr.Item("Ds_ChaveNFe") IsNot DBNull.Value Then
                        .DsChaveNFe = CStr(dr.Item("Ds_ChaveNFe"))
                    Else
                        .DsChaveNFe = String.Empty
                    End If

                    If dr.Item("No_MDFe") IsNot DBNull.Value Then
                        .NoMDFe = CInt(dr.Item("No_MDFe"))
                    Else
                        .NoMDFe = 0
                    End If

                    If dr.Item("Vl_NFe") IsNot DBNull.Value Then
                        .VlNFe = CDec(dr.Item("Vl_NFe"))
                    Else
                        .VlNFe = Decimal.Zero
                    End If

                    If dr.Item("Cd_CidadeDescarga") IsNot DBNull.Value Then
                        .CdCidadeDescarga = CInt(dr.Item("Cd_CidadeDescarga"))
                    Else
                        .CdCidadeDescarga = 0
                    End If

                    If dr.Item("Cd_CidadeIBGEDescarga") IsNot DBNull.Value Then
                        .CdCidadeIBGEDescarga = CInt(dr.Item("Cd_CidadeIBGEDescarga"))
                    Else
                        .CdCidadeIBGEDescarga = 0
                    End If

                    If dr.Item("Nm_CidadeDescarga") IsNot DBNull.Value Then
                        .NmCidadeDescarga = CStr(dr.Item("Nm_CidadeDescarga"))
                    Else
                        .NmCidadeDescarga = String.Empty
                    End If

                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If dr Is Nothing = False Then dr.Close()
        End Try
        Return NfeMDFeBO
    End Function

    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is True, all inside one transaction, so a failure
    ''' on any item leaves none of them committed.
    ''' </summary>
    Public Sub Salvar(ByRef NfeMDFeBO As List(Of NfeMDFeBO))
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            ' The permission check runs on a connection closed before the scope starts, so that
            ' work is outside the transaction.
            BDados.FecharConexao()

            ' RequiresNew starts a transaction independent of any ambient one the caller has, so
            ' an outer rollback does not undo these saves.
            Using Scope As New TransactionScope(RequiresNew)
                ' Reopened inside the scope so the connection can take part in the ambient
                ' transaction.
                Me.BDados.AbrirConexao()

                For Each objNfeMDFeBO As NfeMDFeBO In NfeMDFeBO
                    If objNfeMDFeBO.FoiAtualizado = True Then
                        ' Each item receives the open BancoDeDados before _salvar, so it writes
                        ' through the enlisted connection.
                        objNfeMDFeBO.DefinirBDados(BDados)
                        objNfeMDFeBO._salvar()
                    End If
                Next

                ' Reached only after every item saved; if anything throws first, disposing the
                ' scope without Complete rolls the transaction back.
                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using block has disposed the scope, closing the connection in both
            ' outcomes.
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the list overload, this saves the object without looking at FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef NfeMDFeBO As NfeMDFeBO)
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()

            Using Scope As New TransactionScope(RequiresNew)
                Me.BDados.AbrirConexao()

                NfeMDFeBO.DefinirBDados(BDados)
                NfeMDFeBO._salvar()
                Scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Gated by the "Alterar" permission. The returned object is bound to BDados, and Finally still
    ''' closes the connection after the Return.
    ''' </summary>
    Public Function Novo() As NfeMDFeBO
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Return New NfeMDFeBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever _incluir produces. No TransactionScope is used, so the insert runs directly
    ''' on the opened connection.
    ''' </summary>
    Public Function Incluir(ByRef NfeMDFe As NfeMDFeBO) As Integer
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Incluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

            NfeMDFe.DefinirBDados(BDados)
            Return NfeMDFe._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Like Incluir, runs without a TransactionScope on the connection opened here.
    ''' </summary>
    Public Sub Alterar(ByRef NfeMDFe As NfeMDFeBO)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            NfeMDFe.DefinirBDados(BDados)
            NfeMDFe._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list with no FoiAtualizado filter, all in one RequiresNew
    ''' transaction, so a failure on any item rolls back all the deletions.
    ''' </summary>
    Public Sub Excluir(ByRef NfeMDFeBO As List(Of NfeMDFeBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()

            ' As in Salvar, the permission check happened on a separate connection that is closed
            ' before this scope begins.
            Using Scope As New TransactionScope(RequiresNew)
                Me.BDados.AbrirConexao()

                For Each objNfeMDFeBO As NfeMDFeBO In NfeMDFeBO
                    objNfeMDFeBO.DefinirBDados(BDados)
                    objNfeMDFeBO._excluir()
                Next

                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object form of the transactional delete, following the same close, scope, reopen and
    ''' Complete order.
    ''' </summary>
    Public Sub Excluir(ByRef NfeMDFeBO As NfeMDFeBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()

            Using Scope As New TransactionScope(RequiresNew)
                Me.BDados.AbrirConexao()

                NfeMDFeBO.DefinirBDados(BDados)
                NfeMDFeBO._excluir()

                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

#Region "Privados"

    ''' <summary>
    ''' Any of the five names Consultar, Incluir, Alterar, Excluir or Imprimir yields True. Any
    ''' other name, such as "Gravar", throws ErroGenericoException with the name in the message
    ''' instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim blnPermite As Boolean = False
        ' Needs BDados in a usable state, which is why each public caller opens the connection
        ' before calling here.
        Dim UsuarioVO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                blnPermite = True
            Case "Incluir"
                blnPermite = True
            Case "Alterar"
                blnPermite = True

            Case "Excluir"
                blnPermite = True

            Case "Imprimir"
                blnPermite = True

            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return blnPermite
    End Function

#End Region


End Class
