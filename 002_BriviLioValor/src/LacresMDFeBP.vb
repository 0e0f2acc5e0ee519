' Exposes permission-checked read, insert, update, save and delete operations for LacresMDFeBO
' records, running each through one BancoDeDados connection chosen when the object is built. The
' public methods open the connection and ask _acessoPermitido for the operation. They call a
' data-access object from FabricaDeDados, or the record's own _salvar, _incluir, _alterar or
' _excluir, and close the connection in Finally. Batch and single saves and deletes reopen the
' connection inside a new TransactionScope, so the writes commit together or not at all. The
' Friend _consultar and _obter skip opening and closing, so they need a connection the caller
' already holds open.
Imports BriviLio.Valor.Comum

Public Class LacresMDFeBP

    ''' <summary>
    ''' Shared by every method and handed to each LacresMDFeBO through its constructor or
    ''' DefinirBDados, so records and this object use the same connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

#Region "Construtores"
    Public Sub New()
        ' The parameterless constructor always throws, so an instance cannot exist without a
        ' module and a user.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe LacresMDFeBP sem informar o módulo do Sistema")
    End Sub
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        ' Each listed module gets its own BancoDeDados with an empty second argument. A module
        ' value not listed leaves _BDados as Nothing.
        Select Case NoModuloSistema
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ESus
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ESus, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.eSusAD
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.eSusAD, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.SIA
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.SIA, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Atenua
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Atenua, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Deploy
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Deploy, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.DeployWeb
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.DeployWeb, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Retaguarda
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Retaguarda, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ECommerce
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ECommerce, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Easi
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Easi, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.BemTeVi
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.BemTeVi, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses the caller's BancoDeDados instead of creating one, which lets the Friend _consultar
    ''' and _obter run on a connection the caller has already opened.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "Propriedades da classe"
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region

#Region "Eventos da Classe Business"

    Public Event AndamentoLacresMDFe(ByVal DsAndamento As String)
#End Region

#Region "Consultar"
    ''' <summary>
    ''' Optional Integer parameters defaulting to Nothing are 0 in VB, so omitted filters reach the
    ''' data-access layer as 0, "" and 0.
    ''' </summary>
    Public Function Consultar(Optional CdPessoaUsuaria As Integer = Nothing, Optional DsLacreMDFe As String = "", Optional NoMDFe As Integer = Nothing) As List(Of LacresMDFeBO)
        Dim _LacresMDFeDAL As ILacresMDFeDAL = FabricaDeDados.FabricarLacresMDFeDAL()
        Dim _reader As System.Data.Common.DbDataReader = Nothing
        Dim _listLacresMDFe As New List(Of LacresMDFeBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through BDados.
            BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            _reader = _LacresMDFeDAL._consultar(BDados, CdPessoaUsuaria, DsLacreMDFe, NoMDFe)

            ' Every row becomes one LacresMDFeBO bound to BDados. If no row matches, an empty list
            ' is returned, not Nothing.
            While _reader.Read
                Dim LacresMDFe As New LacresMDFeBO(BDados)

                With LacresMDFe
                    ' Each DBNull column is replaced by a default: 0 for numbers, String.Empty for
                    ' the text, and Nothing for Ic_Sincronizado. A row with only Ds_LacreMDFe set
                    ' yields CdPessoaUsuaria 0, NoMDFe 0 and NoCheckSum 0.
                    If _reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = _reader.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If _reader.Item("Ds_LacreMDFe") IsNot DBNull.Value Then
                        .DsLacreMDFe = _reader.Item("Ds_LacreMDFe")
                    Else
                        .DsLacreMDFe = String.Empty
                    End If
                    If _reader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = _reader.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If _reader.Item("No_MDFe") IsNot DBNull.Value Then
                        .NoMDFe = _reader.Item("No_MDFe")
                    Else
                        .NoMDFe = 0
                    End If
                    If _reader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = _reader.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                _listLacresMDFe.Add(LacresMDFe)

            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success or failure, closing the connection and then the reader if one was
            ' obtained.
            BDados.FecharConexao()
            If Not _reader Is Nothing Then
                _reader.Close()
            End If
        End Try
        Return _listLacresMDFe

    End Function

    ''' <summary>
    ''' Returns the first matching row only, or Nothing when the reader has no row.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef DsLacreMDFe As String, ByRef NoMDFe As Integer) As LacresMDFeBO

        ' Rejects a call with no key at all. For example, (0, "", 0) throws here, while (0, "A1",
        ' 0) goes on to the query. And evaluates all three comparisons, but that changes nothing
        ' because they have no side effects.
        If CdPessoaUsuaria = Nothing And DsLacreMDFe = String.Empty And NoMDFe = Nothing Then
            Throw New Exception("Erro na consulta da LacresMDFe, não foi informado o código para pesquisa")
        End If

        Dim _LacresMDFeDAL As ILacresMDFeDAL = FabricaDeDados.FabricarLacresMDFeDAL()
        Dim _reader As System.Data.Common.DbDataReader
        Dim _LacresMDFe As LacresMDFeBO = Nothing
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            _reader = _LacresMDFeDAL._obter(BDados, CdPessoaUsuaria, DsLacreMDFe, NoMDFe)

            ' Only one Read is done, so any further matching rows are ignored.
            If _reader.Read Then
                _LacresMDFe = New LacresMDFeBO(BDados)

                With _LacresMDFe
                    If _reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = _reader.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If _reader.Item("Ds_LacreMDFe") IsNot DBNull.Value Then
                        .DsLacreMDFe = _reader.Item("Ds_LacreMDFe")
                    Else
                        .DsLacreMDFe = String.Empty
                    End If
                    If _reader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = _reader.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If _reader.Item("No_MDFe") IsNot DBNull.Value Then
                        .NoMDFe = _reader.Item("No_MDFe")
                    Else
                        .NoMDFe = 0
                    End If
                    If _reader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = _reader.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection even when the guard passed and the query failed.
            BDados.FecharConexao()
            If Not _reader Is Nothing Then
                _reader.Close()
            End If
        End Try
        Return _LacresMDFe

    End Function

    ''' <summary>
    ''' Same mapping as Consultar but without AbrirConexao or FecharConexao. BDados must already be
    ''' open, and it stays open afterwards so the caller can run more work on it.
    ''' </summary>
    Friend Function _consultar(Optional CdPessoaUsuaria As Integer = Nothing, Optional DsLacreMDFe As String = "", Optional NoMDFe As Integer = Nothing) As List(Of LacresMDFeBO)
        Dim _LacresMDFeDAL As ILacresMDFeDAL = FabricaDeDados.FabricarLacresMDFeDAL()
        Dim _reader As System.Data.Common.DbDataReader = Nothing
        Dim _listLacresMDFe As New List(Of LacresMDFeBO)
        Try

            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' The permission check still runs first, so a disallowed method name throws before any
            ' query is sent.
            _reader = _LacresMDFeDAL._consultar(BDados, CdPessoaUsuaria, DsLacreMDFe, NoMDFe)

            While _reader.Read
                Dim LacresMDFe As New LacresMDFeBO(BDados)

                With LacresMDFe
                    If _reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = _reader.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If _reader.Item("Ds_LacreMDFe") IsNot DBNull.Value Then
                        .DsLacreMDFe = _reader.Item("Ds_LacreMDFe")
                    Else
                        .DsLacreMDFe = String.Empty
                    End If
                    If _reader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = _reader.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If _reader.Item("No_MDFe") IsNot DBNull.Value Then
                        .NoMDFe = _reader.Item("No_MDFe")
                    Else
                        .NoMDFe = 0
                    End If
                    If _reader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = _reader.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                _listLacresMDFe.Add(LacresMDFe)

            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection is left to the caller that opened it.
            If Not _reader Is Nothing Then
                _reader.Close()
            End If
        End Try
        Return _listLacresMDFe

    End Function

    ''' <summary>
    ''' Like Obter, including the all-empty guard and the single-row read, but runs on the caller's
    ''' already open connection and leaves it open.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef DsLacreMDFe As String, ByRef NoMDFe As Integer) As LacresMDFeBO

        If CdPessoaUsuaria = Nothing And DsLacreMDFe = String.Empty And NoMDFe = Nothing Then
            Throw New Exception("Erro na consulta da LacresMDFe, não foi informado o código para pesquisa")
        End If

        Dim _LacresMDFeDAL As ILacresMDFeDAL = FabricaDeDados.FabricarLacresMDFeDAL()
        Dim _reader As System.Data.Common.DbDataReader
        Dim _LacresMDFe As LacresMDFeBO = Nothing
        Try

            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            _reader = _LacresMDFeDAL._obter(BDados, CdPessoaUsuaria, DsLacreMDFe, NoMDFe)

            If _reader.Read Then
                _LacresMDFe = New LacresMDFeBO(BDados)

                With _LacresMDFe
                    If _reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = _reader.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If _reader.Item("Ds_LacreMDFe") IsNot DBNull.Value Then
                        .DsLacreMDFe = _reader.Item("Ds_LacreMDFe")
                    Else
                        .DsLacreMDFe = String.Empty
                    End If
                    If _reader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = _reader.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If _reader.Item("No_MDFe") IsNot DBNull.Value Then
                        .NoMDFe = _reader.Item("No_MDFe")
                    Else
                        .NoMDFe = 0
                    End If
                    If _reader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = _reader.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not _reader Is Nothing Then
                _reader.Close()
            End If
        End Try
        Return _LacresMDFe

    End Function

#End Region

#Region "Salvar"

    ''' <summary>
    ''' Saves the list as one unit: either every changed record is written or, if one _salvar
    ''' throws, the scope is disposed without Complete and the writes roll back.
    ''' </summary>
    Public Sub Salvar(ByRef LacresMDFeBO As List(Of LacresMDFeBO))
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            ' The connection used for the permission check is closed so the one opened at the next
            ' step is created inside the new TransactionScope and joins its transaction.
            BDados.FecharConexao()
            ' RequiresNew starts a separate transaction even when the caller already has an
            ' ambient one, so this batch commits or rolls back independently of it.
            Using _scope As Transactions.TransactionScope = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each _LacresMDFeBO As LacresMDFeBO In LacresMDFeBO
                    ' Records whose FoiAtualizado is False are skipped. A list of three where only
                    ' one was changed performs one _salvar.
                    If _LacresMDFeBO.FoiAtualizado Then
                        ' Each record is pointed at this object's BDados before saving, so it
                        ' writes through the enlisted connection rather than one it may have held
                        ' before.
                        _LacresMDFeBO.DefinirBDados(BDados)
                        _LacresMDFeBO._salvar()
                    End If
                Next
                ' Complete must be the last step inside the Using. Any exception before it leaves
                ' the transaction uncommitted when the scope is disposed.
                _scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope is disposed, closing the connection opened inside it.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-record form of the batch Salvar. It calls _salvar without checking FoiAtualizado, so
    ''' the record is always written.
    ''' </summary>
    Public Sub Salvar(ByRef LacresMDFeBO As LacresMDFeBO)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            BDados.FecharConexao()
            Using _scope As Transactions.TransactionScope = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                LacresMDFeBO.DefinirBDados(BDados)
                LacresMDFeBO._salvar()
                _scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region "Alterar"
    ''' <summary>
    ''' Checks the Alterar permission and returns an empty LacresMDFeBO bound to BDados. The
    ''' connection is closed again before the caller receives it.
    ''' </summary>
    Public Function Novo() As LacresMDFeBO
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            Return New LacresMDFeBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever Integer _incluir produces. No TransactionScope is used, so the insert runs
    ''' only within the connection opened here.
    ''' </summary>
    Public Function Incluir(ByRef LacresMDFe As LacresMDFeBO) As Integer
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Incluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

            LacresMDFe.DefinirBDados(BDados)
            Return LacresMDFe._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one record through _alterar on this object's connection, with no transaction scope
    ''' of its own.
    ''' </summary>
    Public Sub Alterar(ByRef LacresMDFe As LacresMDFeBO)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            LacresMDFe.DefinirBDados(BDados)
            LacresMDFe._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region "Excluir"
    ''' <summary>
    ''' Deletes every record in the list, with no FoiAtualizado filter, inside one new transaction.
    ''' A failure on any item rolls back the deletes already made in the batch.
    ''' </summary>
    Public Sub Excluir(ByRef LacresMDFeBO As List(Of LacresMDFeBO), Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()
            ' As in Salvar, the permission-check connection was closed so this reopened one
            ' enlists in the RequiresNew transaction.
            Using _scope As Transactions.TransactionScope = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each _LacresMDFeBO As LacresMDFeBO In LacresMDFeBO
                    _LacresMDFeBO.DefinirBDados(BDados)
                    _LacresMDFeBO._excluir()
                Next
                _scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-record delete, wrapped in its own RequiresNew transaction in the same way as the
    ''' batch form.
    ''' </summary>
    Public Sub Excluir(ByRef LacresMDFeBO As LacresMDFeBO, Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()
            Using _scope As Transactions.TransactionScope = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                LacresMDFeBO.DefinirBDados(BDados)
                LacresMDFeBO._excluir()
                _scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub
#End Region

#Region "Funções auxiliares"

    'Verifica se o usuário daquele módulo tem permissões de acesso
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        ' The result starts as False, but every named case sets True and every other name throws,
        ' so the method never returns False.
        Dim _retorno As Boolean = False
        ' Loads the UsuarioBO through BDados, which is why callers open the connection before
        ' calling this.
        Dim _usuarioBO As UsuarioBO = BriviLio.Valor.Contexto._obterUsuario(usuarioVO, BDados)
        ' Matching is exact and case-sensitive. "Consultar", "Incluir", "Alterar", "Excluir" and
        ' "Imprimir" return True, while "consultar" or "Salvar" fall to Case Else and throw
        ' ErroGenericoException with that name in the message.
        Select Case dsMetodo
            Case "Consultar"
                _retorno = True
            Case "Incluir"
                _retorno = True
            Case "Alterar"
                _retorno = True
            Case "Excluir"
                _retorno = True
            Case "Imprimir"
                _retorno = True
            Case Else
                Throw New ErroGenericoException($"O usuário não tem permissão para modulo  : { dsMetodo } procure o suporte técnico")
        End Select

        Return _retorno
    End Function
#End Region

End Class
