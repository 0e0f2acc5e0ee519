' Reads and writes records of SincronizacaoAdministradoraFidelidade, each holding a key, a sync
' time, an id, a table name and a checksum. The class keeps one BancoDeDados and the calling user.
' Each public operation opens that connection, checks the operation through _acessoPermitido, does
' its work and closes the connection in Finally. Reads use the DAL made by FabricaDeDados and copy
' each row field by field into a BO. Writes go to the BO's own _salvar, _incluir, _alterar or
' _excluir, after DefinirBDados hands it this connection. Saves and deletions run inside a new
' TransactionScope, and the Friend _consultar and _obter leave the connection to their caller.
Imports System.Transactions

Public Class SincronizacaoAdministradoraFidelidadeBP

#Region "Propriedades"
    ''' <summary>
    ''' Connection wrapper used by every query and write here and handed to each BO. A constructor
    ''' sets it once, and afterwards it is only read, through the BDados property.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Caller's user data, passed to Contexto._obterUsuario on each permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
#End Region

#Region "Construtor"
    ''' <summary>
    ''' Parameterless construction is refused outright, so every instance must be bound to a system
    ''' module or given a BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe SincronizacaoAdministradoraFidelidadeBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds the BancoDeDados for the module; each listed case passes that same module value with
    ''' an empty second argument. A module value not listed here leaves _BDados as Nothing. The
    ''' ByRef parameters are only read.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)

        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Fisco
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fisco, "")
            Case Comum.Enumerador.ModuloSistema.Industria
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Industria, "")
            Case Comum.Enumerador.ModuloSistema.Servicos
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Servicos, "")
            Case Comum.Enumerador.ModuloSistema.Derivados
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Derivados, "")
            Case Comum.Enumerador.ModuloSistema.GestaoCultivoSafraPecuariaSilvicultura
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.GestaoCultivoSafraPecuariaSilvicultura, "")
            Case Comum.Enumerador.ModuloSistema.ErpJr
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ErpJr, "")
            Case Comum.Enumerador.ModuloSistema.PetFood
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PetFood, "")
            Case Comum.Enumerador.ModuloSistema.API
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.API, "")
            Case Comum.Enumerador.ModuloSistema.Servico
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Servico, "")
            Case Comum.Enumerador.ModuloSistema.Link
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Link, "")
        End Select

        _usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados that another component already holds, so the Friend _consultar and
    ''' _obter can run on that caller's open connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Metodos Públicos"
    ''' <summary>
    ''' Objeto -> BancoDeDados
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            ' Same instance the BOs receive through DefinirBDados and through their constructors.
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Objeto -> usuário logado no sistema
    ''' </summary>
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoSincronizacaoAdministradoraFidelidade(ByVal DsAndamento As String)
    ''' <summary>
    ''' Consultar SincronizacaoAdministradoraFidelidade
    ''' </summary>
    Public Function Consultar(Optional IdSincronizacaoAdministradoraFidelidade As Integer = 0) As System.Collections.Generic.List(Of SincronizacaoAdministradoraFidelidadeBO)

        ' Returns every row the DAL yields for the given id as a list; with no rows the list is
        ' empty, never Nothing. The default id of 0 is passed to dao._consultar unchanged.
        Dim dao As ISincronizacaoAdministradoraFidelidadeDAL = FabricaDeDados.FabricarSincronizacaoAdministradoraFidelidadeDAL
        Dim dr As System.Data.Common.DbDataReader = Nothing

        Dim BO As New System.Collections.Generic.List(Of SincronizacaoAdministradoraFidelidadeBO)

        Try
            ' The connection must be open before _acessoPermitido runs, because that check loads
            ' the user through BDados.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = dao._consultar(BDados, IdSincronizacaoAdministradoraFidelidade)
            Do While dr.Read()
                ' Each row becomes a new BO bound to BDados.
                Dim BoTemp As New SincronizacaoAdministradoraFidelidadeBO(BDados)
                With BoTemp
                    ' NULL columns map to defaults: Ds_Chave and Nm_Tabela to an empty string, the
                    ' id and No_CheckSum to 0, Hr_Sincronizacao to Nothing. So a row with a NULL
                    ' checksum reads the same as one storing 0.
                    If dr("Ds_Chave") Is DBNull.Value Then
                        .DsChave = String.Empty
                    Else
                        .DsChave = dr("Ds_Chave")
                    End If
                    If dr("Hr_Sincronizacao") Is DBNull.Value Then
                        .HrSincronizacao = Nothing
                    Else
                        .HrSincronizacao = dr("Hr_Sincronizacao")
                    End If
                    If dr("Id_SincronizacaoAdministradoraFidelidade") Is DBNull.Value Then
                        .IdSincronizacaoAdministradoraFidelidade = 0
                    Else
                        .IdSincronizacaoAdministradoraFidelidade = dr("Id_SincronizacaoAdministradoraFidelidade")
                    End If
                    If dr("Nm_Tabela") Is DBNull.Value Then
                        .NmTabela = String.Empty
                    Else
                        .NmTabela = dr("Nm_Tabela")
                    End If
                    If dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = 0
                    Else
                        .NoCheckSum = dr("No_CheckSum")
                    End If
                End With
                BO.Add(BoTemp)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection is closed, and the reader too if
            ' one was returned, even when the permission check or the read throws.
            BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return BO
    End Function

    ''' <summary>
    ''' obter sincronizacaoAdministradoraFidelidade
    ''' </summary>  
    ''' <param name="IdSincronizacaoAdministradoraFidelidade">ID</param>
    Public Function Obter(ByRef IdSincronizacaoAdministradoraFidelidade As Integer) As SincronizacaoAdministradoraFidelidadeBO

        ' An id of 0, which is also what Nothing means for an Integer, is refused before any
        ' connection is opened.
        If IdSincronizacaoAdministradoraFidelidade = Nothing OrElse IdSincronizacaoAdministradoraFidelidade = 0 Then
            Throw New Exception("Erro na consulta da SincronizacaoAdministradoraFidelidade, não foi informado o código para pesquisa")
        End If

        Dim dao As ISincronizacaoAdministradoraFidelidadeDAL = FabricaDeDados.FabricarSincronizacaoAdministradoraFidelidadeDAL
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim BO As SincronizacaoAdministradoraFidelidadeBO = Nothing

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = dao._obter(BDados, IdSincronizacaoAdministradoraFidelidade)

            ' Only the first row is read. If the DAL returns none, BO stays Nothing and the caller
            ' gets Nothing rather than an exception.
            If dr.Read() Then
                BO = New SincronizacaoAdministradoraFidelidadeBO(BDados)

                With BO
                    ' Same NULL-to-default mapping as in Consultar.
                    If dr("Ds_Chave") Is DBNull.Value Then
                        .DsChave = String.Empty
                    Else
                        .DsChave = dr("Ds_Chave")
                    End If
                    If dr("Hr_Sincronizacao") Is DBNull.Value Then
                        .HrSincronizacao = Nothing
                    Else
                        .HrSincronizacao = dr("Hr_Sincronizacao")
                    End If
                    If dr("Id_SincronizacaoAdministradoraFidelidade") Is DBNull.Value Then
                        .IdSincronizacaoAdministradoraFidelidade = 0
                    Else
                        .IdSincronizacaoAdministradoraFidelidade = dr("Id_SincronizacaoAdministradoraFidelidade")
                    End If
                    If dr("Nm_Tabela") Is DBNull.Value Then
                        .NmTabela = String.Empty
                    Else
                        .NmTabela = dr("Nm_Tabela")
                    End If
                    If dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = 0
                    Else
                        .NoCheckSum = dr("No_CheckSum")
                    End If
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        ' Nothing when no row matched the id.
        Return BO
    End Function

    ''' <summary>
    ''' Consulta SincronizacaoAdministradoraFidelidade com transação aberta
    ''' </summary>
    Friend Function _consultar(Optional IdSincronizacaoAdministradoraFidelidade As Integer = 0) As System.Collections.Generic.List(Of SincronizacaoAdministradoraFidelidadeBO)

        ' Same mapping as Consultar, but it neither opens nor closes the connection. The caller
        ' must already have BDados open and remains its owner.
        Dim dao As ISincronizacaoAdministradoraFidelidadeDAL = FabricaDeDados.FabricarSincronizacaoAdministradoraFidelidadeDAL
        Dim dr As System.Data.Common.DbDataReader = Nothing

        Dim BO As New System.Collections.Generic.List(Of SincronizacaoAdministradoraFidelidadeBO)

        Try
            ' The permission check also relies on the caller's open connection to load the user.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = dao._consultar(BDados, IdSincronizacaoAdministradoraFidelidade)
            Do While dr.Read()
                Dim BoTemp As New SincronizacaoAdministradoraFidelidadeBO(BDados)
                With BoTemp
                    If dr("Ds_Chave") Is DBNull.Value Then
                        .DsChave = String.Empty
                    Else
                        .DsChave = dr("Ds_Chave")
                    End If
                    If dr("Hr_Sincronizacao") Is DBNull.Value Then
                        .HrSincronizacao = Nothing
                    Else
                        .HrSincronizacao = dr("Hr_Sincronizacao")
                    End If
                    If dr("Id_SincronizacaoAdministradoraFidelidade") Is DBNull.Value Then
                        .IdSincronizacaoAdministradoraFidelidade = 0
                    Else
                        .IdSincronizacaoAdministradoraFidelidade = dr("Id_SincronizacaoAdministradoraFidelidade")
                    End If
                    If dr("Nm_Tabela") Is DBNull.Value Then
                        .NmTabela = String.Empty
                    Else
                        .NmTabela = dr("Nm_Tabela")
                    End If
                    If dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = 0
                    Else
                        .NoCheckSum = dr("No_CheckSum")
                    End If
                End With
                BO.Add(BoTemp)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection stays open for the caller.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return BO
    End Function

    ''' <summary>
    ''' Obter sincronizacaoAdministradoraFidelidade com transação aberta
    ''' </summary>
    ''' <param name="IdSincronizacaoAdministradoraFidelidade">ID</param>
    Friend Function _obter(ByRef IdSincronizacaoAdministradoraFidelidade As Integer) As SincronizacaoAdministradoraFidelidadeBO

        ' Same id guard and single-row read as Obter, without opening or closing the connection.
        If IdSincronizacaoAdministradoraFidelidade = Nothing OrElse IdSincronizacaoAdministradoraFidelidade = 0 Then
            Throw New Exception("Erro na consulta da SincronizacaoAdministradoraFidelidade, não foi informado o código para pesquisa")
        End If

        Dim dao As ISincronizacaoAdministradoraFidelidadeDAL = FabricaDeDados.FabricarSincronizacaoAdministradoraFidelidadeDAL
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim BO As SincronizacaoAdministradoraFidelidadeBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = dao._obter(BDados, IdSincronizacaoAdministradoraFidelidade)

            If dr.Read() Then
                BO = New SincronizacaoAdministradoraFidelidadeBO(BDados)

                With BO
                    If dr("Ds_Chave") Is DBNull.Value Then
                        .DsChave = String.Empty
                    Else
                        .DsChave = dr("Ds_Chave")
                    End If
                    If dr("Hr_Sincronizacao") Is DBNull.Value Then
                        .HrSincronizacao = Nothing
                    Else
                        .HrSincronizacao = dr("Hr_Sincronizacao")
                    End If
                    If dr("Id_SincronizacaoAdministradoraFidelidade") Is DBNull.Value Then
                        .IdSincronizacaoAdministradoraFidelidade = 0
                    Else
                        .IdSincronizacaoAdministradoraFidelidade = dr("Id_SincronizacaoAdministradoraFidelidade")
                    End If
                    If dr("Nm_Tabela") Is DBNull.Value Then
                        .NmTabela = String.Empty
                    Else
                        .NmTabela = dr("Nm_Tabela")
                    End If
                    If dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = 0
                    Else
                        .NoCheckSum = dr("No_CheckSum")
                    End If
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes just the reader and leaves the connection open for the caller.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return BO
    End Function

    ''' <summary>
    ''' Salvar os dados de SincronizacaoAdministradoraFidelidade
    ''' </summary>
    ''' <param name="SincronizacaoAdministradoraFidelidadeBO">Objeto a ter os dados Salvos</param>
    Public Sub Salvar(ByRef SincronizacaoAdministradoraFidelidadeBO As System.Collections.Generic.List(Of SincronizacaoAdministradoraFidelidadeBO))

        ' The permission check runs on a short-lived connection that is closed again before the
        ' TransactionScope starts. The writes then use a connection opened while the new
        ' transaction is ambient.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()


            'inicia a transação
            Using scope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                ' RequiresNew starts a transaction independent of any the caller holds. The
                ' connection is reopened here, inside the scope.
                BDados.AbrirConexao()

                ' Only BOs flagged FoiAtualizado are written, each first given this BDados so its
                ' _salvar uses the connection opened in the scope. Example: a list of three with
                ' two flagged gives two _salvar calls and one commit. If the second call throws,
                ' Complete is skipped and disposing the scope rolls back the first as well.
                For Each BoTemp In SincronizacaoAdministradoraFidelidadeBO
                    If BoTemp.FoiAtualizado Then
                        BoTemp.DefinirBDados(BDados)
                        BoTemp._salvar()
                    End If
                Next

                ' Reached only when every flagged item saved. An empty list, or one with nothing
                ' flagged, still completes an empty transaction.
                scope.Complete()
            End Using 'fim da transação

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection whether or not the scope committed; the Using block has
            ' already been disposed by this point.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Salvar os dados de SincronizacaoAdministradoraFidelidade
    ''' </summary>
    ''' <param name="SincronizacaoAdministradoraFidelidadeBO">Objeto a ter os dados Salvos</param>
    Public Sub Salvar(ByRef SincronizacaoAdministradoraFidelidadeBO As SincronizacaoAdministradoraFidelidadeBO)
        ' Same order as the list overload: check, close, then reopen inside a RequiresNew scope.
        ' Here the BO is saved without looking at FoiAtualizado.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            'inicia a transação
            Using scope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                SincronizacaoAdministradoraFidelidadeBO.DefinirBDados(BDados)
                SincronizacaoAdministradoraFidelidadeBO._salvar()
                ' Without this call, leaving the Using block rolls the save back.
                scope.Complete()
            End Using 'fim da transação

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    Public Function Novo() As SincronizacaoAdministradoraFidelidadeBO
        ' Requires the Alterar permission rather than Incluir. The connection is opened only for
        ' that check and closed in Finally after the new BO, bound to BDados, is returned. Nothing
        ' is written to the database.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New SincronizacaoAdministradoraFidelidadeBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Executa a etapa de registro de dados -> Inserção
    ''' </summary>
    ''' <param name="SincronizacaoAdministradoraFidelidade">Objeto SincronizacaoAdministradoraFidelidade a ser persistido</param>
    ''' <returns>Id da SincronizacaoAdministradoraFidelidade</returns>
    Public Function Incluir(ByRef SincronizacaoAdministradoraFidelidade As SincronizacaoAdministradoraFidelidadeBO) As Integer

        ' Unlike Salvar and Excluir, no TransactionScope is created, so _incluir runs on the plain
        ' connection. The integer _incluir returns is passed back, and Finally still closes the
        ' connection after that value is computed.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If


            SincronizacaoAdministradoraFidelidade.DefinirBDados(BDados)
            Return SincronizacaoAdministradoraFidelidade._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Executa a etapa de registro de dados -> Alteração
    ''' </summary>
    ''' <param name="SincronizacaoAdministradoraFidelidade">Objeto SincronizacaoAdministradoraFidelidade a ser Alterado</param>
    Public Sub Alterar(ByRef SincronizacaoAdministradoraFidelidade As SincronizacaoAdministradoraFidelidadeBO)

        ' Same pattern as Incluir under the Alterar permission, with no transaction scope and no
        ' result.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            SincronizacaoAdministradoraFidelidade.DefinirBDados(BDados)
            SincronizacaoAdministradoraFidelidade._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Excluir um objeto da SincronizacaoAdministradoraFidelidade
    ''' </summary>
    ''' <param name="SincronizacaoAdministradoraFidelidadeBO">SincronizacaoAdministradoraFidelidade a ser excluído</param>
    Public Sub Excluir(ByRef SincronizacaoAdministradoraFidelidadeBO As System.Collections.Generic.List(Of SincronizacaoAdministradoraFidelidadeBO), Optional IcSincronizando As Boolean = False)

        ' Deletes every item in the list, with no FoiAtualizado filter, inside one RequiresNew
        ' transaction. If any _excluir throws, none of the deletions is committed.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            'inicia a transação
            Using scope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' Each BO receives this BDados before _excluir, so the delete goes through the
                ' connection opened inside the scope.
                For Each BoTemp In SincronizacaoAdministradoraFidelidadeBO
                    BoTemp.DefinirBDados(BDados)
                    BoTemp._excluir()
                Next
                scope.Complete()
            End Using 'fim da transação

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Excluir um objeto do SincronizacaoAdministradoraFidelidade
    ''' </summary>
    ''' <param name="SincronizacaoAdministradoraFidelidadeBO">SincronizacaoAdministradoraFidelidade a ser excluído</param>
    Public Sub Excluir(ByRef SincronizacaoAdministradoraFidelidadeBO As SincronizacaoAdministradoraFidelidadeBO, Optional IcSincronizando As Boolean = False)

        ' Single-item form of the list Excluir, with the same permission check, close, reopen and
        ' commit sequence.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            'inicia a transação
            Using scope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                SincronizacaoAdministradoraFidelidadeBO.DefinirBDados(BDados)
                SincronizacaoAdministradoraFidelidadeBO._excluir()
                scope.Complete()
            End Using 'fim da transação

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region "Metodos Privados"
    ''' <summary>
    ''' Decides by operation name. The five names listed (Consultar, Incluir, Alterar, Excluir,
    ''' Imprimir) all yield True, so the Not checks in the callers pass for them. Any other name,
    ''' e.g. "Exportar", throws ErroGenericoException, whose message joins that name with the
    ''' support text.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim CanExecute As Boolean = False

        Dim Usuario As UsuarioBO
        ' Loads the user through BDados. For this reason every caller opens the connection first,
        ' or relies on its own caller having done so.
        Usuario = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                CanExecute = True

            Case "Incluir"
                CanExecute = True

            Case "Alterar"
                CanExecute = True

            Case "Excluir"
                CanExecute = True

            Case "Imprimir"
                CanExecute = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return CanExecute
    End Function
#End Region
End Class
