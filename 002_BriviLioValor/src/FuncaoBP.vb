' Business-layer access to function records (FuncaoBO), backed by one BancoDeDados chosen per
' system module. Reads get a reader from an IFuncaoDAL built by FabricaDeDados and copy each row
' into a FuncaoBO, replacing DBNull with 0, False or String.Empty. Writes hand the shared
' BancoDeDados to each FuncaoBO and call its own _salvar, _incluir, _alterar or _excluir. Public
' methods open the connection, run the _acessoPermitido check and close the connection in Finally.
' The Friend _consultar and _obter skip opening and closing, so a caller that already holds the
' connection open can reuse it. List saves, list deletes, both Salvar overloads and the single
' Excluir run inside a new TransactionScope, so a failure partway through commits nothing.
Imports System.Transactions
Imports BriviLio.Valor.Comum
''' <summary>
''' Holds one database wrapper and one user for its whole lifetime; every business object it reads
''' or writes is bound to that same wrapper.
''' </summary>
Public Class FuncaoBP

#Region " Atributos "

    ''' <summary>
    ''' Set only by a constructor and passed to the DAL, to every FuncaoBO and to the user lookup,
    ''' so all of them share one connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

#End Region

#Region " NEW "

    ''' <summary>
    ''' Throws so that no instance can exist without a module and a database wrapper.
    ''' </summary>
    Public Sub New()

        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe FuncaoBP sem informar o módulo do Sistema")

    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the given module with an empty second argument; a module value not
    ''' listed below leaves _BDados as Nothing, and the first AbrirConexao call then fails.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)

        Select Case NoModuloSistema
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Valor
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Valor, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorFin
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorFin, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorEDoc
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorEDoc, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorEstoque
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorEstoque, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorBook
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorBook, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorDFe
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorDFe, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorCTe
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorCTe, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorNFe
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorNFe, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorEscritorioContabil
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorEscritorioContabil, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorBancoAtende
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorBancoAtende, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorBoleto
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorBoleto, "")
        End Select
        ' The user is stored whatever the module branch did.
        _usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Reuses a wrapper the caller already owns, so this object works on the caller's connection
    ''' and inside any transaction the caller has open.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)

        _BDados = BDados
        _usuarioVO = UsuarioVO

    End Sub

#End Region

#Region " Propriedades "

    ''' <summary>
    ''' Returns the same instance held in _BDados, not a copy, so objects given this value share its
    ''' connection state.
    ''' </summary>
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

#End Region

#Region " EVENTOS "

    Public Event AndamentoFuncao(DsAndamento As String)

#End Region

#Region " Metodos Públicos "


    ''' <summary>
    ''' Opens the connection, checks the "Consultar" permission and returns one FuncaoBO per row
    ''' from the DAL. CdFuncao (default 0) goes to the DAL unchanged, and the DAL decides which rows
    ''' match. An empty result gives an empty list, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdFuncao As Integer = 0) As List(Of FuncaoBO)

        Dim oDadosDAL As IFuncaoDAL
        Dim dtrResultado As Data.Common.DbDataReader = Nothing

        oDadosDAL = FabricaDeDados.FabricarFuncaoDAL()

        Dim dsRetorno As New List(Of FuncaoBO)

        Try
            ' Opened before the permission check because _acessoPermitido looks up the user
            ' through _BDados.
            _BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dtrResultado = oDadosDAL._consultar(BDados, CdFuncao)

            Do While dtrResultado.Read

                ' Each object gets the shared BDados, so later Salvar or Excluir calls on it use
                ' this same connection.
                Dim oDadosBO As New FuncaoBO(BDados)
                With oDadosBO

                    ' Every column is tested for DBNull before it is copied. For example, a row
                    ' with a NULL Nm_Funcao and a NULL Vl_Salario yields NmFuncao = String.Empty
                    ' and VlSalario = 0 instead of a cast error.
                    If Not dtrResultado("Cd_Funcao") Is System.DBNull.Value Then
                        .CdFuncao = dtrResultado("Cd_Funcao")
                    Else
                        .CdFuncao = 0
                    End If

                    ' A NULL flag is read as False, so rows with no value look not synchronized.
                    If Not dtrResultado("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = dtrResultado("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not dtrResultado("Nm_Funcao") Is System.DBNull.Value Then
                        .NmFuncao = dtrResultado("Nm_Funcao")
                    Else
                        .NmFuncao = String.Empty
                    End If

                    If Not dtrResultado("Tx_AdicionalPericulosidade") Is System.DBNull.Value Then
                        .TxAdicionalPericulosidade = dtrResultado("Tx_AdicionalPericulosidade")
                    Else
                        .TxAdicionalPericulosidade = 0
                    End If

                    If Not dtrResultado("Vl_Salario") Is System.DBNull.Value Then
                        .VlSalario = dtrResultado("Vl_Salario")
                    Else
                        .VlSalario = 0
                    End If


                    If Not dtrResultado("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = dtrResultado("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                dsRetorno.Add(oDadosBO)

            Loop

        Catch oExcept As Exception
            ' Rethrows so the Finally block still closes the connection before the error reaches
            ' the caller.
            Throw oExcept

        Finally
            ' Runs on success and on failure. dtrResultado is still Nothing if the failure
            ' happened before the DAL returned a reader, which is why it is tested first.
            _BDados.FecharConexao()
            If Not dtrResultado Is Nothing Then dtrResultado.Close()
        End Try

        Return dsRetorno

    End Function

    ''' <summary>
    ''' Returns the single function with the given code, or Nothing if the DAL returns no row. A
    ''' code of 0 is rejected before any connection is opened.
    ''' </summary>
    Public Function Obter(ByRef CdFuncao As Integer) As FuncaoBO

        Dim oDadosDAL As IFuncaoDAL
        Dim dtrResultado As Data.Common.DbDataReader = Nothing
        Dim dsRetorno As FuncaoBO = Nothing

        If CdFuncao = 0 Then Throw New Exception("Erro na consulta da Funcao, não foi informado o código para pesquisa")
        oDadosDAL = FabricaDeDados.FabricarFuncaoDAL()

        Try
            _BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            dtrResultado = oDadosDAL._obter(BDados, CdFuncao)

            ' Only the first row is read; any further rows the reader holds are ignored.
            If dtrResultado.Read Then

                Dim oDadosBO As New FuncaoBO(BDados)
                With oDadosBO

                    If Not dtrResultado("Cd_Funcao") Is System.DBNull.Value Then
                        .CdFuncao = dtrResultado("Cd_Funcao")
                    Else
                        .CdFuncao = 0
                    End If

                    If Not dtrResultado("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = dtrResultado("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not dtrResultado("Nm_Funcao") Is System.DBNull.Value Then
                        .NmFuncao = dtrResultado("Nm_Funcao")
                    Else
                        .NmFuncao = String.Empty
                    End If

                    If Not dtrResultado("Tx_AdicionalPericulosidade") Is System.DBNull.Value Then
                        .TxAdicionalPericulosidade = dtrResultado("Tx_AdicionalPericulosidade")
                    Else
                        .TxAdicionalPericulosidade = 0
                    End If

                    If Not dtrResultado("Vl_Salario") Is System.DBNull.Value Then
                        .VlSalario = dtrResultado("Vl_Salario")
                    Else
                        .VlSalario = 0
                    End If


                    If Not dtrResultado("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = dtrResultado("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                dsRetorno = oDadosBO

            End If

        Catch oExcept As Exception
            Throw oExcept
        Finally
            _BDados.FecharConexao()
            If Not dtrResultado Is Nothing Then dtrResultado.Close()
        End Try

        ' Nothing here means no matching row was found. The permission and connection failures
        ' above throw instead.
        Return dsRetorno

    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes the connection. The caller must
    ''' already have BDados open, for example an object built with the Friend constructor inside an
    ''' outer operation. Only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdFuncao As Integer = 0) As List(Of FuncaoBO)

        Dim oDadosDAL As IFuncaoDAL
        Dim dtrResultado As Data.Common.DbDataReader = Nothing

        oDadosDAL = FabricaDeDados.FabricarFuncaoDAL()

        Dim dsRetorno As New List(Of FuncaoBO)

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dtrResultado = oDadosDAL._consultar(BDados, CdFuncao)

            Do While dtrResultado.Read

                Dim oDadosBO As New FuncaoBO(BDados)
                With oDadosBO

                    If Not dtrResultado("Cd_Funcao") Is System.DBNull.Value Then
                        .CdFuncao = dtrResultado("Cd_Funcao")
                    Else
                        .CdFuncao = 0
                    End If

                    If Not dtrResultado("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = dtrResultado("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not dtrResultado("Nm_Funcao") Is System.DBNull.Value Then
                        .NmFuncao = dtrResultado("Nm_Funcao")
                    Else
                        .NmFuncao = String.Empty
                    End If

                    If Not dtrResultado("Tx_AdicionalPericulosidade") Is System.DBNull.Value Then
                        .TxAdicionalPericulosidade = dtrResultado("Tx_AdicionalPericulosidade")
                    Else
                        .TxAdicionalPericulosidade = 0
                    End If

                    If Not dtrResultado("Vl_Salario") Is System.DBNull.Value Then
                        .VlSalario = dtrResultado("Vl_Salario")
                    Else
                        .VlSalario = 0
                    End If


                    If Not dtrResultado("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = dtrResultado("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                dsRetorno.Add(oDadosBO)

            Loop

        Catch oExcept As Exception
            Throw oExcept

        Finally
            If Not dtrResultado Is Nothing Then dtrResultado.Close()
        End Try

        Return dsRetorno

    End Function

    ''' <summary>
    ''' Connection-neutral counterpart of Obter. The caller keeps the connection open, and this
    ''' method closes only its reader. It still rejects code 0 and returns Nothing when no row comes
    ''' back.
    ''' </summary>
    Friend Function _obter(ByRef CdFuncao As Integer) As FuncaoBO

        Dim oDadosDAL As IFuncaoDAL
        Dim dtrResultado As Data.Common.DbDataReader = Nothing
        Dim dsRetorno As FuncaoBO = Nothing

        If CdFuncao = 0 Then Throw New Exception("Erro na consulta da Funcao, não foi informado o código para pesquisa")
        oDadosDAL = FabricaDeDados.FabricarFuncaoDAL()

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            dtrResultado = oDadosDAL._obter(BDados, CdFuncao)

            If dtrResultado.Read Then

                Dim oDadosBO As New FuncaoBO(BDados)
                With oDadosBO

                    If Not dtrResultado("Cd_Funcao") Is System.DBNull.Value Then
                        .CdFuncao = dtrResultado("Cd_Funcao")
                    Else
                        .CdFuncao = 0
                    End If

                    If Not dtrResultado("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = dtrResultado("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not dtrResultado("Nm_Funcao") Is System.DBNull.Value Then
                        .NmFuncao = dtrResultado("Nm_Funcao")
                    Else
                        .NmFuncao = String.Empty
                    End If

                    If Not dtrResultado("Tx_AdicionalPericulosidade") Is System.DBNull.Value Then
                        .TxAdicionalPericulosidade = dtrResultado("Tx_AdicionalPericulosidade")
                    Else
                        .TxAdicionalPericulosidade = 0
                    End If

                    If Not dtrResultado("Vl_Salario") Is System.DBNull.Value Then
                        .VlSalario = dtrResultado("Vl_Salario")
                    Else
                        .VlSalario = 0
                    End If


                    If Not dtrResultado("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = dtrResultado("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                dsRetorno = oDadosBO

            End If

        Catch oExcept As Exception
            Throw oExcept
        Finally
            If Not dtrResultado Is Nothing Then dtrResultado.Close()
        End Try

        Return dsRetorno

    End Function

    ''' <summary>
    ''' Saves only the objects whose FoiAtualizado is True, all in one new transaction, so unchanged
    ''' items in the list cost no database call.
    ''' </summary>
    Public Sub Salvar(ByRef FuncaoBO As List(Of FuncaoBO))

        Try
            _BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closed after the permission check and reopened inside the scope, so that the
            ' connection used for the saves is opened within the new ambient transaction.
            _BDados.FecharConexao()
            ' RequiresNew starts a separate transaction even if the caller already has one, so
            ' this batch commits or rolls back on its own.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                _BDados.AbrirConexao()

                For Each oDadosBO As FuncaoBO In FuncaoBO
                    If oDadosBO.FoiAtualizado Then
                        ' The object is bound to this class's wrapper before saving, so the write
                        ' runs on the connection opened inside the scope.
                        oDadosBO.DefinirBDados(BDados)
                        oDadosBO._salvar()
                    End If
                Next
                ' Without Complete, disposing the scope rolls back. For example, with three
                ' changed items where the second _salvar throws, execution skips this line and
                ' none of the three writes is kept.
                scope.Complete()
            End Using
        Catch oExcept As Exception
            Throw oExcept
        Finally
            _BDados.FecharConexao()
        End Try

    End Sub
    ''' <summary>
    ''' Single-object version. Unlike the list overload it does not test FoiAtualizado, so the
    ''' object is always passed to _salvar.
    ''' </summary>
    Public Sub Salvar(ByRef FuncaoBO As FuncaoBO)

        Try
            _BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            _BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                _BDados.AbrirConexao()

                FuncaoBO.DefinirBDados(BDados)
                FuncaoBO._salvar()

                scope.Complete()
            End Using

        Catch oExcept As Exception
            Throw oExcept
        Finally
            _BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Requires the "Alterar" permission and returns a new, unsaved FuncaoBO bound to this wrapper.
    ''' The connection opened for the check is closed in Finally after the return value is built.
    ''' </summary>
    Public Function Novo() As FuncaoBO

        Try
            _BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If


            Return New FuncaoBO(BDados)

        Catch oExcept As Exception

            Throw oExcept

        Finally
            _BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Inserts through the object's own _incluir on the shared connection, without a
    ''' TransactionScope, and returns whatever Integer _incluir produces.
    ''' </summary>
    Public Function Incluir(ByRef Funcao As FuncaoBO) As Integer

        Try
            _BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            Funcao.DefinirBDados(BDados)
            ' The Finally block still closes the connection after this Return value has been
            ' computed.
            Return Funcao._incluir()


        Catch oExcept As Exception
            Throw oExcept
        Finally
            _BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Updates through the object's own _alterar with no transaction scope of its own, so the write
    ''' joins any ambient transaction the caller may have.
    ''' </summary>
    Public Sub Alterar(ByRef Funcao As FuncaoBO)

        Try
            _BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If


            Funcao.DefinirBDados(BDados)

            Funcao._alterar()

        Catch oExcept As Exception
            Throw oExcept
        Finally
            _BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every object in the list, with no FoiAtualizado filter, in one new transaction; if
    ''' any _excluir throws, none of the deletions is committed.
    ''' </summary>
    Public Sub Excluir(ByRef FuncaoBO As List(Of FuncaoBO), Optional ByVal IcSincronizando As Boolean = False)

        Try
            _BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            _BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                _BDados.AbrirConexao()
                For Each oDadosBO As FuncaoBO In FuncaoBO
                    oDadosBO.DefinirBDados(BDados)
                    oDadosBO._excluir()
                Next
                scope.Complete()
            End Using
        Catch oExcept As Exception
            Throw oExcept
        Finally
            _BDados.FecharConexao()
        End Try

    End Sub
    ''' <summary>
    ''' Single-object delete inside its own RequiresNew scope, after the same permission check used
    ''' by the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef FuncaoBO As FuncaoBO, Optional ByVal IcSincronizando As Boolean = False)

        Try
            _BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            _BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                FuncaoBO.DefinirBDados(BDados)
                FuncaoBO._excluir()

                scope.Complete()
            End Using

        Catch oExcept As Exception
            Throw oExcept
        Finally
            _BDados.FecharConexao()
        End Try

    End Sub




#End Region

#Region " Metodos Privados "

    ''' <summary>
    ''' Validates the operation name. "Consultar", "Incluir", "Alterar", "Excluir" and "Impremir"
    ''' each return True as soon as they are matched. Any other string throws. For example, passing
    ''' "Salvar" raises ErroGenericoException naming "Salvar", so callers must pass one of these
    ''' exact names.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim blnAcessoPermitido As Boolean = False

        ' Loads the user on each call through _BDados, which the public methods in this class open
        ' before calling here.
        Dim VOUsuario As UsuarioBO = Contexto._obterUsuario(_usuarioVO, _BDados)
        Select Case dsMetodo
            Case "Consultar"
                blnAcessoPermitido = True

                If blnAcessoPermitido Then

                    Return blnAcessoPermitido

                End If

            Case "Incluir"
                blnAcessoPermitido = True

                If blnAcessoPermitido Then

                    Return blnAcessoPermitido

                End If

            Case "Alterar"

                blnAcessoPermitido = True

                If blnAcessoPermitido Then

                    Return blnAcessoPermitido


                End If

            Case "Excluir"

                blnAcessoPermitido = True

                If blnAcessoPermitido Then

                    Return blnAcessoPermitido


                End If

            Case "Impremir"

                blnAcessoPermitido = True

                If blnAcessoPermitido Then

                    Return blnAcessoPermitido


                End If

            Case Else

                ' The message embeds the unrecognised name followed by the support hint, which
                ' shows which caller passed it.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

        Return blnAcessoPermitido

    End Function

#End Region

End Class
