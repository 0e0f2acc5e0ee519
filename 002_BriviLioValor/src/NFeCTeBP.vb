''' <summary>
''' Loads and persists NFeCTeBO records, which carry issuer and user codes, a CTe type and number,
''' an NFe key, a value, a sync flag and a checksum. Each public method opens the connection held in
''' BDados, runs _acessoPermitido, then calls either the DAO from FabricaDeDados or the record's own
''' _salvar, _incluir, _alterar or _excluir after handing it the connection through DefinirBDados.
''' The connection is closed in Finally. Reads turn each DbDataReader row into an NFeCTeBO,
''' replacing database nulls with 0, an empty string or False. Batch and single saves and deletes
''' run inside a new TransactionScope, while the Friend members leave opening and closing the
''' connection to their caller.
''' </summary>
Public Class NFeCTeBP
    ''' <summary>
    ''' Database object shared by every method here and handed to each NFeCTeBO created, read or
    ''' saved; only the constructors set it.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User handed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO
    Public Sub New()
        ' Parameterless construction is refused, so no instance exists without a module and its
        ' database object.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe NFeCTeBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Builds a new BancoDeDados for the chosen module, each listed module mapping to the
    ''' same-named module; a value not listed in the Select leaves _BDados as Nothing.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Sistema
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Sistema, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Estoque
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Estoque, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Faturamento
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Faturamento, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Patrimonio
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Patrimonio, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.PontoDeVenda
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PontoDeVenda, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ModuloWEB
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ModuloWEB, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Servico
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Servico, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CRM
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CRM, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Contabilidade
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Contabilidade, "")
        End Select

        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Shares a BancoDeDados the caller already owns, which is what the Friend _consultar and
    ''' _obter rely on, since they neither open nor close the connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        'Construtor utilizado somento pelas classes de controle do Sistema
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
    ''' <summary>
    ''' Returns every row the DAO's _consultar yields for the filters, which are passed through
    ''' unchanged, defaults included; when nothing matches, the result is an empty list, never
    ''' Nothing.
    ''' </summary>
    Public Function Consultar(Optional CdPessoaEmitente As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional CdTipoCTe As Integer = 0, Optional DsChaveNFe As String = "", Optional NoCTe As Integer = 0, Optional VlNFe As Decimal = 0) As List(Of NFeCTeBO)
        Dim DAO As INFeCTeDAL = FabricaDeDados.FabricarNFeCTeDAL
        Dim RS As Common.DbDataReader = Nothing
        Dim lista As New List(Of NFeCTeBO)
        Try
            ' Opened first so the permission check, which passes BDados to Contexto._obterUsuario,
            ' and the query both run on the open connection.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            RS = DAO._consultar(BDados, CdPessoaEmitente, CdPessoaUsuaria, CdTipoCTe, DsChaveNFe, NoCTe, VlNFe)
            Do While RS.Read
                ' Every item gets this instance's BDados, so later work through the item uses the
                ' same database object.
                Dim item As New NFeCTeBO(BDados)
                With item
                    ' Each column is null-checked the same way: a DBNull Cd_PessoaEmitente becomes
                    ' 0, a DBNull Ds_ChaveNFe becomes String.Empty and a DBNull Ic_Sincronizado
                    ' becomes False, so no property ends up holding DBNull.
                    If Not RS("Cd_PessoaEmitente") Is DBNull.Value Then .CdPessoaEmitente = RS("Cd_PessoaEmitente") Else .CdPessoaEmitente = 0
                    If Not RS("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = RS("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not RS("Cd_TipoCTe") Is DBNull.Value Then .CdTipoCTe = RS("Cd_TipoCTe") Else .CdTipoCTe = 0
                    If Not RS("Ds_ChaveNFe") Is DBNull.Value Then .DsChaveNFe = RS("Ds_ChaveNFe") Else .DsChaveNFe = String.Empty
                    If Not RS("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = RS("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not RS("No_CTe") Is DBNull.Value Then .NoCTe = RS("No_CTe") Else .NoCTe = 0
                    If Not RS("Vl_NFe") Is DBNull.Value Then .VlNFe = RS("Vl_NFe") Else .VlNFe = 0
                    If Not RS("No_CheckSum") Is DBNull.Value Then .NoCheckSum = RS("No_CheckSum") Else .NoCheckSum = 0
                End With
                lista.Add(item)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on error alike, so the connection is closed even when the
            ' permission check throws before any reader exists.
            Call BDados.FecharConexao()
            If Not RS Is Nothing Then RS.Close()

        End Try
        Return lista
    End Function
    ''' <summary>
    ''' Returns the first row the DAO's _obter finds, or Nothing when no row matches; VlNFe plays no
    ''' part in this lookup.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCTe As Integer, ByRef DsChaveNFe As String, ByRef NoCTe As Integer) As NFeCTeBO
        ' Rejects the call only when all five keys are empty: for example CdPessoaEmitente 0,
        ' CdPessoaUsuaria 0, CdTipoCTe 0, DsChaveNFe empty and NoCTe 15 passes, because one key is
        ' set.
        If CdPessoaEmitente = 0 And CdPessoaUsuaria = 0 And CdTipoCTe = 0 And DsChaveNFe = String.Empty And NoCTe = 0 Then
            Throw New Exception("Erro na consulta da NFeCTe, não foi informado o código para pesquisa")
        Else
            Dim DAO As INFeCTeDAL = FabricaDeDados.FabricarNFeCTeDAL
            Dim RS As Common.DbDataReader = Nothing
            Dim obj As NFeCTeBO = Nothing
            Try
                BDados.AbrirConexao()
                If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
                RS = DAO._obter(BDados, CdPessoaEmitente, CdPessoaUsuaria, CdTipoCTe, DsChaveNFe, NoCTe)
                ' Read is called once, so any further matching rows are ignored.
                If RS.Read Then
                    obj = New NFeCTeBO(BDados)
                    With obj
                        If Not RS("Cd_PessoaEmitente") Is DBNull.Value Then .CdPessoaEmitente = RS("Cd_PessoaEmitente") Else .CdPessoaEmitente = 0
                        If Not RS("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = RS("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                        If Not RS("Cd_TipoCTe") Is DBNull.Value Then .CdTipoCTe = RS("Cd_TipoCTe") Else .CdTipoCTe = 0
                        If Not RS("Ds_ChaveNFe") Is DBNull.Value Then .DsChaveNFe = RS("Ds_ChaveNFe") Else .DsChaveNFe = String.Empty
                        If Not RS("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = RS("Ic_Sincronizado") Else .IcSincronizado = False
                        If Not RS("No_CTe") Is DBNull.Value Then .NoCTe = RS("No_CTe") Else .NoCTe = 0
                        If Not RS("Vl_NFe") Is DBNull.Value Then .VlNFe = RS("Vl_NFe") Else .VlNFe = 0
                        If Not RS("No_CheckSum") Is DBNull.Value Then .NoCheckSum = RS("No_CheckSum") Else .NoCheckSum = 0

                    End With
                End If
            Catch ex As Exception
                Throw ex
            Finally
                Call BDados.FecharConexao()
                If Not RS Is Nothing Then RS.Close()
            End Try
            Return obj
        End If
    End Function
    ''' <summary>
    ''' Same query and null mapping as Consultar, for callers that already hold an open connection
    ''' on the shared BancoDeDados; it closes only the reader and leaves the connection as it found
    ''' it.
    ''' </summary>
    Friend Function _consultar(Optional CdPessoaEmitente As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional CdTipoCTe As Integer = 0, Optional DsChaveNFe As String = "", Optional NoCTe As Integer = 0, Optional VlNFe As Decimal = 0) As List(Of NFeCTeBO)
        Dim DAO As INFeCTeDAL = FabricaDeDados.FabricarNFeCTeDAL
        Dim RS As Common.DbDataReader = Nothing
        Dim lista As New List(Of NFeCTeBO)
        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            RS = DAO._consultar(BDados, CdPessoaEmitente, CdPessoaUsuaria, CdTipoCTe, DsChaveNFe, NoCTe, VlNFe)
            Do While RS.Read
                Dim item As New NFeCTeBO(BDados)
                With item
                    If Not RS("Cd_PessoaEmitente") Is DBNull.Value Then .CdPessoaEmitente = RS("Cd_PessoaEmitente") Else .CdPessoaEmitente = 0
                    If Not RS("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = RS("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not RS("Cd_TipoCTe") Is DBNull.Value Then .CdTipoCTe = RS("Cd_TipoCTe") Else .CdTipoCTe = 0
                    If Not RS("Ds_ChaveNFe") Is DBNull.Value Then .DsChaveNFe = RS("Ds_ChaveNFe") Else .DsChaveNFe = String.Empty
                    If Not RS("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = RS("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not RS("No_CTe") Is DBNull.Value Then .NoCTe = RS("No_CTe") Else .NoCTe = 0
                    If Not RS("Vl_NFe") Is DBNull.Value Then .VlNFe = RS("Vl_NFe") Else .VlNFe = 0
                    If Not RS("No_CheckSum") Is DBNull.Value Then .NoCheckSum = RS("No_CheckSum") Else .NoCheckSum = 0
                End With
                lista.Add(item)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If Not RS Is Nothing Then RS.Close()

        End Try
        Return lista
    End Function
    ''' <summary>
    ''' Same as Obter, including the all-keys-empty check, but without opening or closing the
    ''' connection, so the caller must have BDados open.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCTe As Integer, ByRef DsChaveNFe As String, ByRef NoCTe As Integer) As NFeCTeBO
        If CdPessoaEmitente = 0 And CdPessoaUsuaria = 0 And CdTipoCTe = 0 And DsChaveNFe = String.Empty And NoCTe = 0 Then
            Throw New Exception("Erro na consulta da NFeCTe, não foi informado o código para pesquisa")
        Else
            Dim DAO As INFeCTeDAL = FabricaDeDados.FabricarNFeCTeDAL
            Dim RS As Common.DbDataReader = Nothing
            Dim obj As NFeCTeBO = Nothing
            Try
                If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
                RS = DAO._obter(BDados, CdPessoaEmitente, CdPessoaUsuaria, CdTipoCTe, DsChaveNFe, NoCTe)
                If RS.Read Then
                    obj = New NFeCTeBO(BDados)
                    With obj
                        If Not RS("Cd_PessoaEmitente") Is DBNull.Value Then .CdPessoaEmitente = RS("Cd_PessoaEmitente") Else .CdPessoaEmitente = 0
                        If Not RS("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = RS("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                        If Not RS("Cd_TipoCTe") Is DBNull.Value Then .CdTipoCTe = RS("Cd_TipoCTe") Else .CdTipoCTe = 0
                        If Not RS("Ds_ChaveNFe") Is DBNull.Value Then .DsChaveNFe = RS("Ds_ChaveNFe") Else .DsChaveNFe = String.Empty
                        If Not RS("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = RS("Ic_Sincronizado") Else .IcSincronizado = False
                        If Not RS("No_CTe") Is DBNull.Value Then .NoCTe = RS("No_CTe") Else .NoCTe = 0
                        If Not RS("Vl_NFe") Is DBNull.Value Then .VlNFe = RS("Vl_NFe") Else .VlNFe = 0
                        If Not RS("No_CheckSum") Is DBNull.Value Then .NoCheckSum = RS("No_CheckSum") Else .NoCheckSum = 0

                    End With
                End If
            Catch ex As Exception
                Throw ex
            Finally
                If Not RS Is Nothing Then RS.Close()
            End Try
            Return obj
        End If
    End Function
    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is True, all in one new transaction; if any _salvar
    ''' throws, Complete is skipped and the whole batch is rolled back.
    ''' </summary>
    Public Sub Salvar(ByRef NFeCTeBO As List(Of NFeCTeBO))
        Try
            BDados.AbrirConexao()
            ' The permission check uses its own short-lived connection, closed on the next line
            ' before the transaction starts.
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()

            ' RequiresNew gives this batch its own transaction even inside a caller's scope, so an
            ' outer rollback does not undo a completed batch.
            Using ts As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                ' Reopened inside the scope so the connection is opened while the new ambient
                ' transaction is active.
                BDados.AbrirConexao()
                For Each obj As NFeCTeBO In NFeCTeBO
                    If obj.FoiAtualizado Then
                        ' Each item is bound to this instance's BDados before saving, whatever
                        ' database object it carried before.
                        obj.DefinirBDados(BDados)
                        obj._salvar()
                    End If
                Next
                ' Reached only when every item has been saved; leaving the Using block without it
                ' rolls the work back.
                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection reopened inside the scope, also when a save failed.
            Call BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Saves one record in its own new transaction, calling _salvar regardless of FoiAtualizado,
    ''' unlike the list overload.
    ''' </summary>
    Public Sub Salvar(ByRef NFeCTeBO As NFeCTeBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()

            Using ts As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                NFeCTeBO.DefinirBDados(BDados)
                NFeCTeBO._salvar()
                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Call BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Returns an empty NFeCTeBO bound to BDados, gated by the Alterar permission; the connection
    ''' is closed again before the caller receives the object.
    ''' </summary>
    Public Function Novo() As NFeCTeBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Return New NFeCTeBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Call BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Inserts through the record's own _incluir and returns its Integer result; unlike Salvar and
    ''' Excluir, no TransactionScope is created here.
    ''' </summary>
    Public Function Incluir(ByRef NFeCTe As NFeCTeBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            NFeCTe.DefinirBDados(BDados)
            Return NFeCTe._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Call BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Updates through _alterar on the open connection, also without a transaction scope.
    ''' </summary>
    Public Sub Alterar(ByRef NFeCTe As NFeCTeBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            NFeCTe.DefinirBDados(BDados)
            NFeCTe._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Call BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, in one new transaction, so a
    ''' failure on any item undoes the deletes already made in this batch.
    ''' </summary>
    Public Sub Excluir(ByRef NFeCTeBO As List(Of NFeCTeBO), Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()

            Using ts As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each n As NFeCTeBO In NFeCTeBO
                    n.DefinirBDados(BDados)
                    n._excluir()
                Next
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Call BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes one record in its own new transaction, following the same check-close-reopen order
    ''' as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef NFeCTeBO As BriviLio.Valor.NFeCTeBO, Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()

            Using ts As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                NFeCTeBO.DefinirBDados(BDados)
                NFeCTeBO._excluir()
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Call BDados.FecharConexao()
        End Try
    End Sub
    Public Delegate Sub AndamentoNFeCTeEventHandler(ByVal DsAndamento As String)
    Public Event AndamentoNFeCTe As AndamentoNFeCTeEventHandler

    ''' <summary>
    ''' Grants the five known action names (Consultar, Incluir, Alterar, Excluir, Imprimir) and
    ''' throws ErroGenericoException for any other name, so a misspelled action fails loudly instead
    ''' of returning False; the user lookup on BDados runs first, so any exception it raises comes
    ''' before the name is checked.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim retorno As Boolean = False
        Dim usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, Me.BDados)
        Select Case dsMetodo
            Case "Consultar" : retorno = True
            Case "Incluir" : retorno = True
            Case "Alterar" : retorno = True
            Case "Excluir" : retorno = True
            Case "Imprimir" : retorno = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return retorno
    End Function
End Class
