' Reads and writes records of errors raised during the daily closing, each keyed by
' Cd_PessoaUsuaria, No_Erro and No_Sequencia and carrying Ds_Erro and No_CheckSum. Public methods
' open the shared BancoDeDados, pass the action name to _acessoPermitido, delegate to a DAL
' obtained from FabricaDeDados or to the BO's own _salvar, _incluir, _alterar or _excluir, and
' close the connection in Finally. The Friend methods _consultar and _obter do the same reads
' without opening or closing the connection, so the caller must already hold it open. Salvar and
' Excluir check permission, close the connection, then reopen it inside a new TransactionScope so
' the writes happen after the scope exists. Every BO built or written here is handed this class's
' BDados, through its constructor or DefinirBDados.
Imports BriviLio.Valor.Comum

''' <summary>
''' Holds one database handle and one user for its lifetime, and every public and Friend method
''' works through them.
''' </summary>
Public Class ErroAndamentoFechamentoDiarioBP
    ''' <summary>
    ''' Set once by a constructor and passed to the DAL and to every BO, so all work of an instance
    ''' shares one BancoDeDados.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Only used to resolve the user in _acessoPermitido.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

#Region "Construtores"

    ''' <summary>
    ''' Always throws, so an instance can only come from a constructor that names the system module.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ErroAndamentoFechamentoDiarioBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module gets a BancoDeDados for that same module with an empty second argument; a
    ''' module value not listed leaves _BDados as Nothing.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Valor
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Valor, "")
            Case Enumerador.ModuloSistema.valorMovel
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.valorMovel, "")
            Case Enumerador.ModuloSistema.ValorWEB
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorWEB, "")
            Case Enumerador.ModuloSistema.ValorCTe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorCTe, "")
            Case Enumerador.ModuloSistema.ValorNFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorNFe, "")
            Case Enumerador.ModuloSistema.ValorNFe_MVC
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorNFe_MVC, "")
            Case Enumerador.ModuloSistema.GeradorNotaFiscais
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.GeradorNotaFiscais, "")
            Case Enumerador.ModuloSistema.ValorMDFe_MVC
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorMDFe_MVC, "")
            Case Enumerador.ModuloSistema.SPEDFiscal
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SPEDFiscal, "")
            Case Enumerador.ModuloSistema.GestaoDOF
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.GestaoDOF, "")
        End Select

        _usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Lets code in the same assembly reuse an existing BancoDeDados instead of creating one per
    ''' module.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)

        _BDados = BDados

        _usuarioVO = UsuarioVO

    End Sub

#End Region

    ''' <summary>
    ''' Exposes the handle used by every method, so callers can share it, for example with the
    ''' Friend constructor.
    ''' </summary>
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

    Public Event AndamentoErroAndamentoFechamentoDiario(ByVal DsAndamento As String)


    ''' <summary>
    ''' Passes the three values unchanged to the DAL and turns every returned row into a BO; no rows
    ''' gives an empty list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoErro As Integer = 0, Optional ByVal NoSequencia As Integer = 0) As List(Of ErroAndamentoFechamentoDiarioBO)
        Dim ErroAndamentoFechamentoDiarioDAL As IErroAndamentoFechamentoDiarioDAL
        ErroAndamentoFechamentoDiarioDAL = FabricaDeDados.FabricarErroAndamentoFechamentoDiarioDAL
        Dim dtrResultado As Common.DbDataReader = Nothing
        Dim ErroAndamentoFechamentoDiarioBOList As New List(Of ErroAndamentoFechamentoDiarioBO)

        Try
            ' Opened before the permission check because _acessoPermitido loads the user through
            ' BDados.
            BDados.AbrirConexao()
            Dim ErroAndamentoFechamentoDiarioBO As ErroAndamentoFechamentoDiarioBO


            If Not (_acessoPermitido("Consultar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dtrResultado = ErroAndamentoFechamentoDiarioDAL._consultar(BDados, CdPessoaUsuaria, NoErro, NoSequencia)

            Do While dtrResultado.Read

                ' Each row gets its own BO bound to the same BDados, so later writes through it
                ' use this connection.
                ErroAndamentoFechamentoDiarioBO = New ErroAndamentoFechamentoDiarioBO(BDados)
                With ErroAndamentoFechamentoDiarioBO

                    ' A DBNull column becomes 0 or String.Empty, so a row with a null Ds_Erro and
                    ' null No_CheckSum yields DsErro = "" and NoCheckSum = 0.
                    If Not (dtrResultado("Cd_PessoaUsuaria") Is DBNull.Value) Then .CdPessoaUsuaria = dtrResultado("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not (dtrResultado("Ds_Erro") Is DBNull.Value) Then .DsErro = dtrResultado("Ds_Erro") Else .DsErro = String.Empty
                    If Not (dtrResultado("No_Erro") Is DBNull.Value) Then .NoErro = dtrResultado("No_Erro") Else .NoErro = 0
                    If Not (dtrResultado("No_Sequencia") Is DBNull.Value) Then .NoSequencia = dtrResultado("No_Sequencia") Else .NoSequencia = 0
                    If Not (dtrResultado("No_CheckSum") Is DBNull.Value) Then .NoCheckSum = dtrResultado("No_CheckSum") Else .NoCheckSum = 0

                End With


                ErroAndamentoFechamentoDiarioBOList.Add(ErroAndamentoFechamentoDiarioBO)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on any exception, including a failed permission check, so the
            ' connection is closed before the reader.
            BDados.FecharConexao()
            If dtrResultado IsNot Nothing Then
                dtrResultado.Close()
            End If
        End Try

        Return ErroAndamentoFechamentoDiarioBOList

    End Function

    ''' <summary>
    ''' Returns one BO for the first row the DAL gives, or Nothing when there is no row.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef NoErro As Integer, ByRef NoSequencia As Integer) As ErroAndamentoFechamentoDiarioBO


        ' Rejects only the case where all three keys are 0; any single nonzero key, such as (5, 0,
        ' 0), goes on to the DAL.
        If CdPessoaUsuaria = 0 And NoErro = 0 And NoSequencia = 0 Then
            Throw New Exception("Erro na consulta da ErroAndamentoFechamentoDiario, não foi informado o código para pesquisa")
        End If

        Dim ErroAndamentoFechamentoDiarioDAL As IErroAndamentoFechamentoDiarioDAL
        ErroAndamentoFechamentoDiarioDAL = FabricaDeDados.FabricarErroAndamentoFechamentoDiarioDAL
        Dim dtrResultado As Common.DbDataReader = Nothing

        Dim ErroAndamentoFechamentoDiarioBO As ErroAndamentoFechamentoDiarioBO = Nothing

        Try
            BDados.AbrirConexao()
            If Not (_acessoPermitido("Consultar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dtrResultado = ErroAndamentoFechamentoDiarioDAL._obter(BDados, CdPessoaUsuaria, NoErro, NoSequencia)
            ' Only the first row is read; any further rows are ignored.
            If (dtrResultado.Read) Then

                ErroAndamentoFechamentoDiarioBO = New ErroAndamentoFechamentoDiarioBO(BDados)
                With ErroAndamentoFechamentoDiarioBO

                    If Not (dtrResultado("Cd_PessoaUsuaria") Is DBNull.Value) Then .CdPessoaUsuaria = dtrResultado("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not (dtrResultado("Ds_Erro") Is DBNull.Value) Then .DsErro = dtrResultado("Ds_Erro") Else .DsErro = String.Empty
                    If Not (dtrResultado("No_Erro") Is DBNull.Value) Then .NoErro = dtrResultado("No_Erro") Else .NoErro = 0
                    If Not (dtrResultado("No_Sequencia") Is DBNull.Value) Then .NoSequencia = dtrResultado("No_Sequencia") Else .NoSequencia = 0
                    If Not (dtrResultado("No_CheckSum") Is DBNull.Value) Then .NoCheckSum = dtrResultado("No_CheckSum") Else .NoCheckSum = 0

                End With


            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If dtrResultado IsNot Nothing Then
                dtrResultado.Close()
            End If
        End Try

        Return ErroAndamentoFechamentoDiarioBO
    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes the connection, so the caller
    ''' must have BDados open and it stays open afterwards.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoErro As Integer = 0, Optional ByVal NoSequencia As Integer = 0) As List(Of ErroAndamentoFechamentoDiarioBO)
        Dim ErroAndamentoFechamentoDiarioDAL As IErroAndamentoFechamentoDiarioDAL
        ErroAndamentoFechamentoDiarioDAL = FabricaDeDados.FabricarErroAndamentoFechamentoDiarioDAL
        Dim dtrResultado As Common.DbDataReader = Nothing
        Dim ErroAndamentoFechamentoDiarioBOList As New List(Of ErroAndamentoFechamentoDiarioBO)

        Try
            Dim ErroAndamentoFechamentoDiarioBO As ErroAndamentoFechamentoDiarioBO

            If Not (_acessoPermitido("Consultar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Relies on the caller's open connection, since nothing in this method opens it.
            dtrResultado = ErroAndamentoFechamentoDiarioDAL._consultar(BDados, CdPessoaUsuaria, NoErro, NoSequencia)

            Do While dtrResultado.Read

                ErroAndamentoFechamentoDiarioBO = New ErroAndamentoFechamentoDiarioBO(BDados)
                With ErroAndamentoFechamentoDiarioBO

                    If Not (dtrResultado("Cd_PessoaUsuaria") Is DBNull.Value) Then .CdPessoaUsuaria = dtrResultado("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not (dtrResultado("Ds_Erro") Is DBNull.Value) Then .DsErro = dtrResultado("Ds_Erro") Else .DsErro = String.Empty
                    If Not (dtrResultado("No_Erro") Is DBNull.Value) Then .NoErro = dtrResultado("No_Erro") Else .NoErro = 0
                    If Not (dtrResultado("No_Sequencia") Is DBNull.Value) Then .NoSequencia = dtrResultado("No_Sequencia") Else .NoSequencia = 0
                    If Not (dtrResultado("No_CheckSum") Is DBNull.Value) Then .NoCheckSum = dtrResultado("No_CheckSum") Else .NoCheckSum = 0

                End With


                ErroAndamentoFechamentoDiarioBOList.Add(ErroAndamentoFechamentoDiarioBO)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection is left as the caller had it.
            If dtrResultado IsNot Nothing Then
                dtrResultado.Close()
            End If
        End Try

        Return ErroAndamentoFechamentoDiarioBOList

    End Function

    ''' <summary>
    ''' Same as Obter, including the all-zero key check, but without opening or closing the
    ''' connection, for callers that already hold BDados open.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef NoErro As Integer, ByRef NoSequencia As Integer) As ErroAndamentoFechamentoDiarioBO


        If CdPessoaUsuaria = 0 And NoErro = 0 And NoSequencia = 0 Then
            Throw New Exception("Erro na consulta da ErroAndamentoFechamentoDiario, não foi informado o código para pesquisa")
        End If

        Dim ErroAndamentoFechamentoDiarioDAL As IErroAndamentoFechamentoDiarioDAL
        ErroAndamentoFechamentoDiarioDAL = FabricaDeDados.FabricarErroAndamentoFechamentoDiarioDAL
        Dim dtrResultado As Common.DbDataReader = Nothing

        Dim ErroAndamentoFechamentoDiarioBO As ErroAndamentoFechamentoDiarioBO = Nothing

        Try
            If Not (_acessoPermitido("Consultar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dtrResultado = ErroAndamentoFechamentoDiarioDAL._obter(BDados, CdPessoaUsuaria, NoErro, NoSequencia)
            ' A missing row leaves the result as Nothing, which callers must check.
            If (dtrResultado.Read) Then

                ErroAndamentoFechamentoDiarioBO = New ErroAndamentoFechamentoDiarioBO(BDados)
                With ErroAndamentoFechamentoDiarioBO

                    If Not (dtrResultado("Cd_PessoaUsuaria") Is DBNull.Value) Then .CdPessoaUsuaria = dtrResultado("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not (dtrResultado("Ds_Erro") Is DBNull.Value) Then .DsErro = dtrResultado("Ds_Erro") Else .DsErro = String.Empty
                    If Not (dtrResultado("No_Erro") Is DBNull.Value) Then .NoErro = dtrResultado("No_Erro") Else .NoErro = 0
                    If Not (dtrResultado("No_Sequencia") Is DBNull.Value) Then .NoSequencia = dtrResultado("No_Sequencia") Else .NoSequencia = 0
                    If Not (dtrResultado("No_CheckSum") Is DBNull.Value) Then .NoCheckSum = dtrResultado("No_CheckSum") Else .NoCheckSum = 0

                End With


            End If

        Catch ex As Exception
            Throw ex
        Finally
            If dtrResultado IsNot Nothing Then
                dtrResultado.Close()
            End If
        End Try

        Return ErroAndamentoFechamentoDiarioBO

    End Function

    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is True, all inside one RequiresNew scope; if any
    ''' _salvar throws, Complete is skipped and disposing the scope discards the work, while an
    ''' empty list completes with nothing written.
    ''' </summary>
    Public Sub Salvar(ByRef ErroAndamentoFechamentoDiarioBO As List(Of ErroAndamentoFechamentoDiarioBO))
        Try
            BDados.AbrirConexao()
            If Not (_acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closed here so that the reopening happens inside the transaction scope below rather
            ' than before it.
            BDados.FecharConexao()

            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each ErroAndamentoFechamentoDiario As ErroAndamentoFechamentoDiarioBO In ErroAndamentoFechamentoDiarioBO

                    If ErroAndamentoFechamentoDiario.FoiAtualizado Then

                        ' Binds each item to this class's connection before it writes, since it
                        ' may have been built with another one.
                        ErroAndamentoFechamentoDiario.DefinirBDados(BDados)
                        ErroAndamentoFechamentoDiario._salvar()

                    End If

                Next

                ' Reached only when every item saved without an exception.
                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the list overload, this one saves the BO whether or not FoiAtualizado is set.
    ''' </summary>
    Public Sub Salvar(ByRef ErroAndamentoFechamentoDiarioBO As ErroAndamentoFechamentoDiarioBO)
        Try
            BDados.AbrirConexao()
            If Not (_acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ErroAndamentoFechamentoDiarioBO.DefinirBDados(BDados)
                ErroAndamentoFechamentoDiarioBO._salvar()

                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' The connection is opened only for the permission check; Finally closes it after the new BO
    ''' is built, so the BO holds BDados in a closed state.
    ''' </summary>
    Public Function Novo() As ErroAndamentoFechamentoDiarioBO
        Try
            BDados.AbrirConexao()
            If Not (_acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New ErroAndamentoFechamentoDiarioBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Runs without a TransactionScope and returns whatever integer _incluir produces, after the
    ''' Finally has closed the connection.
    ''' </summary>
    Public Function Incluir(ByRef ErroAndamentoFechamentoDiario As ErroAndamentoFechamentoDiarioBO) As Integer
        Try
            BDados.AbrirConexao()

            If Not (_acessoPermitido("Incluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ErroAndamentoFechamentoDiario.DefinirBDados(BDados)

            Return ErroAndamentoFechamentoDiario._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Checks the "Alterar" permission and writes through _alterar directly, with no
    ''' TransactionScope around it.
    ''' </summary>
    Public Sub Alterar(ByRef ErroAndamentoFechamentoDiario As ErroAndamentoFechamentoDiarioBO)
        Try
            BDados.AbrirConexao()

            If Not (_acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ErroAndamentoFechamentoDiario.DefinirBDados(BDados)

            ErroAndamentoFechamentoDiario._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, in one RequiresNew scope, so
    ''' one failed _excluir rolls back the deletions already made in it.
    ''' </summary>
    Public Sub Excluir(ByRef ErroAndamentoFechamentoDiarioBO As List(Of ErroAndamentoFechamentoDiarioBO), Optional ByVal IcSincronizando As Boolean = False)


        Try
            BDados.AbrirConexao()

            If Not (_acessoPermitido("Excluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each ErroAndamentoFechamentoDiario As ErroAndamentoFechamentoDiarioBO In ErroAndamentoFechamentoDiarioBO

                    ErroAndamentoFechamentoDiario.DefinirBDados(BDados)
                    ErroAndamentoFechamentoDiario._excluir()

                Next

                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item form of the list Excluir, with the same close-and-reopen order around its own
    ''' scope.
    ''' </summary>
    Public Sub Excluir(ByRef ErroAndamentoFechamentoDiarioBO As ErroAndamentoFechamentoDiarioBO, Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()
            If Not (_acessoPermitido("Excluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ErroAndamentoFechamentoDiarioBO.DefinirBDados(BDados)
                ErroAndamentoFechamentoDiarioBO._excluir()

                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Resolves the user through Contexto._obterUsuario with BDados, so it needs an open connection
    ''' and any failure there propagates to the caller. Each of the five known names returns True,
    ''' and any other name throws instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim ic As Boolean = False
        'verificar se usuario tem determinada permissao

        Dim UsuarioBO As UsuarioBO
        UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                ic = True
            Case "Incluir"
                ic = True
            Case "Alterar"
                ic = True
            Case "Excluir"
                ic = True
            Case "Imprimir"
                ic = True
            Case Else
                ' An unknown name, for example "Imprimir2", produces the message "O usuário não
                ' tem permissão para modulo  : Imprimir2 procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return ic

    End Function


End Class
