' Business layer for stock records per piping system, plus a reading of physical tank stock. It
' reads rows from a data-access object supplied by FabricaDeDados and maps each row into an
' EstoqueSisTubulacaoBO. Public methods open the shared BancoDeDados connection, check access and
' close the connection in Finally. The underscore Friend methods never open or close it, so the
' caller must already have it open. Saves and deletes check access on one connection, then reopen
' it inside a new TransactionScope, so a batch is committed only when every item succeeds.
Imports System.Transactions
Imports System.Data.Common

Public Class EstoqueSisTubulacaoBP

    ''' <summary>
    ''' Connection holder shared by every method here and handed to each BO and helper BP this class
    ''' creates. All of them therefore work on the same open or closed connection state.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Logged-in user passed to Contexto._obterUsuario during access checks and forwarded to every
    ''' helper BP constructed here.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Always throws, so an instance can only be built with a module or with an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe EstoqueSisTubulacaoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a new BancoDeDados for the chosen module, passing an empty string as the second
    ''' argument. A module value not listed in the Select Case leaves _BDados as Nothing.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.PCPV
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PCPV, "")
            Case Comum.Enumerador.ModuloSistema.DisCOM
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DisCOM, "")
            Case Comum.Enumerador.ModuloSistema.RET
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.RET, "")
            Case Comum.Enumerador.ModuloSistema.NFeNFCe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFeNFCe, "")
            Case Comum.Enumerador.ModuloSistema.SAT
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SAT, "")
            Case Comum.Enumerador.ModuloSistema.FINANCEIRO
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FINANCEIRO, "")
            Case Comum.Enumerador.ModuloSistema.MASTER
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MASTER, "")
            Case Comum.Enumerador.ModuloSistema.MDFe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MDFe, "")
            Case Comum.Enumerador.ModuloSistema.CIOT
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CIOT, "")
            Case Comum.Enumerador.ModuloSistema.CTe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTe, "")
            Case Comum.Enumerador.ModuloSistema.NFSe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFSe, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a caller's BancoDeDados instead of creating one, so this object joins whatever
    ''' connection and transaction state that caller has.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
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

    Public Event AndamentoEstoqueSisTubulacao(ByVal DsAndamento As String)

#Region "Metodos Públicos de acesso aos metodos de persistencia"

    ''' <summary>
    ''' Omitted filters arrive as the type defaults: 0 for the codes and Date.MinValue for the date.
    ''' They are passed to the DAL unchanged, together with -1 as the last argument. Returns an
    ''' empty list when no row matches.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal CdSisTubulacao As Byte = Nothing, Optional ByVal DtEstoque As Date = Nothing) As List(Of EstoqueSisTubulacaoBO)

        Dim EstoqueSisTubulacaoDAL As IEstoqueSisTubulacaoDAL = FabricaDeDados.FabricarEstoqueSisTubulacaoDAL
        Dim Dr As DbDataReader = Nothing
        Dim EstoqueSisTubulacao As New List(Of EstoqueSisTubulacaoBO)
        Try
            ' The connection is opened before the access check because _acessoPermitido loads the
            ' user through Contexto with this same BDados.
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Dr = EstoqueSisTubulacaoDAL._consultar(Me.BDados, CdPessoaUsuaria, CdSisTubulacao, DtEstoque, -1)

            Do While Dr.Read()
                Dim BemBO As New EstoqueSisTubulacaoBO(Me.BDados)
                With BemBO
                    ' Each column that comes back as DBNull becomes the property's default: 0,
                    ' False or Date.MinValue, or an empty string for Nm_Produto. A null column and
                    ' a stored zero therefore look the same to callers.
                    If Not Dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CType(Dr("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = Nothing
                    If Not Dr("Cd_Produto") Is DBNull.Value Then .CdProduto = CType(Dr("Cd_Produto"), Integer) Else .CdProduto = Nothing
                    If Not Dr("Cd_SisTubulacao") Is DBNull.Value Then .CdSisTubulacao = CType(Dr("Cd_SisTubulacao"), Byte) Else .CdSisTubulacao = Nothing
                    If Not Dr("Dt_Estoque") Is DBNull.Value Then .DtEstoque = CType(Dr("Dt_Estoque"), Date) Else .DtEstoque = Nothing
                    If Not Dr("Fl_CalcFecDiario") Is DBNull.Value Then .FlCalcFecDiario = CType(Dr("Fl_CalcFecDiario"), Boolean) Else .FlCalcFecDiario = Nothing
                    If Not Dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CType(Dr("Ic_Sincronizado"), Boolean) Else .IcSincronizado = Nothing
                    If Not Dr("Qt_Entradas") Is DBNull.Value Then .QtEntradas = CType(Dr("Qt_Entradas"), Double) Else .QtEntradas = Nothing
                    If Not Dr("Qt_Estoque") Is DBNull.Value Then .QtEstoque = CType(Dr("Qt_Estoque"), Double) Else .QtEstoque = Nothing
                    If Not Dr("Qt_EstoqueAnt") Is DBNull.Value Then .QtEstoqueAnt = CType(Dr("Qt_EstoqueAnt"), Double) Else .QtEstoqueAnt = Nothing
                    If Not Dr("Qt_Perdas") Is DBNull.Value Then .QtPerdas = CType(Dr("Qt_Perdas"), Double) Else .QtPerdas = Nothing
                    If Not Dr("Qt_Saidas") Is DBNull.Value Then .QtSaidas = CType(Dr("Qt_Saidas"), Double) Else .QtSaidas = Nothing
                    If Not Dr("Qt_Sobras") Is DBNull.Value Then .QtSobras = CType(Dr("Qt_Sobras"), Double) Else .QtSobras = Nothing
                    If Not Dr("Nm_Produto") Is DBNull.Value Then .NmProduto = CType(Dr("Nm_Produto"), String) Else .NmProduto = String.Empty
                    If Not Dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CType(Dr("No_CheckSum"), Integer) Else .NoCheckSum = Nothing
                End With
                EstoqueSisTubulacao.Add(BemBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed before the reader in every exit path, including the one
            ' where permission is refused.
            Me.BDados.FecharConexao()
            If Not Dr Is Nothing Then Dr.Close()
        End Try
        Return EstoqueSisTubulacao
    End Function

    ''' <summary>
    ''' Looks up one record by its three key parts. Returns Nothing when the DAL yields no row, and
    ''' uses only the first row if it yields several.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdSisTubulacao As Byte, ByRef DtEstoque As Date) As EstoqueSisTubulacaoBO

        ' Rejects the call only when all three keys are at their defaults, for example 0, 0 and
        ' Date.MinValue. A call with just one key set, such as a date alone, goes through to the
        ' DAL.
        If CdPessoaUsuaria = Nothing And CdSisTubulacao = Nothing And DtEstoque = Nothing Then
            Throw New Exception("Erro na consulta da EstoqueSisTubulacao, não foi informado o código para pesquisa")
        End If

        Dim EstoqueSisTubulacaoDAL As IEstoqueSisTubulacaoDAL = FabricaDeDados.FabricarEstoqueSisTubulacaoDAL
        Dim Dr As DbDataReader = Nothing
        Dim EstoqueSisTubulacao As EstoqueSisTubulacaoBO = Nothing
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Dr = EstoqueSisTubulacaoDAL._obter(Me.BDados, CdPessoaUsuaria, CdSisTubulacao, DtEstoque)

            ' A single Read keeps only the first row, so any further rows are ignored.
            If Dr.Read Then
                Dim BemBO As New EstoqueSisTubulacaoBO(Me.BDados)
                With BemBO
                    If Not Dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CType(Dr("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = Nothing
                    If Not Dr("Cd_Produto") Is DBNull.Value Then .CdProduto = CType(Dr("Cd_Produto"), Integer) Else .CdProduto = Nothing
                    If Not Dr("Cd_SisTubulacao") Is DBNull.Value Then .CdSisTubulacao = CType(Dr("Cd_SisTubulacao"), Byte) Else .CdSisTubulacao = Nothing
                    If Not Dr("Dt_Estoque") Is DBNull.Value Then .DtEstoque = CType(Dr("Dt_Estoque"), Date) Else .DtEstoque = Nothing
                    If Not Dr("Fl_CalcFecDiario") Is DBNull.Value Then .FlCalcFecDiario = CType(Dr("Fl_CalcFecDiario"), Boolean) Else .FlCalcFecDiario = Nothing
                    If Not Dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CType(Dr("Ic_Sincronizado"), Boolean) Else .IcSincronizado = Nothing
                    If Not Dr("Qt_Entradas") Is DBNull.Value Then .QtEntradas = CType(Dr("Qt_Entradas"), Double) Else .QtEntradas = Nothing
                    If Not Dr("Qt_Estoque") Is DBNull.Value Then .QtEstoque = CType(Dr("Qt_Estoque"), Double) Else .QtEstoque = Nothing
                    If Not Dr("Qt_EstoqueAnt") Is DBNull.Value Then .QtEstoqueAnt = CType(Dr("Qt_EstoqueAnt"), Double) Else .QtEstoqueAnt = Nothing
                    If Not Dr("Qt_Perdas") Is DBNull.Value Then .QtPerdas = CType(Dr("Qt_Perdas"), Double) Else .QtPerdas = Nothing
                    If Not Dr("Qt_Saidas") Is DBNull.Value Then .QtSaidas = CType(Dr("Qt_Saidas"), Double) Else .QtSaidas = Nothing
                    If Not Dr("Qt_Sobras") Is DBNull.Value Then .QtSobras = CType(Dr("Qt_Sobras"), Double) Else .QtSobras = Nothing
                    If Not Dr("Nm_Produto") Is DBNull.Value Then .NmProduto = CType(Dr("Nm_Produto"), String) Else .NmProduto = String.Empty
                    If Not Dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CType(Dr("No_CheckSum"), Integer) Else .NoCheckSum = Nothing
                End With
                EstoqueSisTubulacao = BemBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not Dr Is Nothing Then Dr.Close()
        End Try
        Return EstoqueSisTubulacao
    End Function

    ''' <summary>
    ''' Same mapping as Consultar but without opening or closing the connection. It is meant for
    ''' callers that already hold BDados open, possibly inside their own transaction.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal CdSisTubulacao As Byte = Nothing, Optional ByVal DtEstoque As Date = Nothing) As List(Of EstoqueSisTubulacaoBO)

        Dim EstoqueSisTubulacaoDAL As IEstoqueSisTubulacaoDAL = FabricaDeDados.FabricarEstoqueSisTubulacaoDAL
        Dim Dr As DbDataReader = Nothing
        Dim EstoqueSisTubulacao As New List(Of EstoqueSisTubulacaoBO)
        Try
            ' The access check still runs here and needs the caller's connection to be open
            ' already.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Dr = EstoqueSisTubulacaoDAL._consultar(Me.BDados, CdPessoaUsuaria, CdSisTubulacao, DtEstoque, -1)

            Do While Dr.Read()
                Dim BemBO As New EstoqueSisTubulacaoBO(Me.BDados)
                With BemBO
                    If Not Dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CType(Dr("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = Nothing
                    If Not Dr("Cd_Produto") Is DBNull.Value Then .CdProduto = CType(Dr("Cd_Produto"), Integer) Else .CdProduto = Nothing
                    If Not Dr("Cd_SisTubulacao") Is DBNull.Value Then .CdSisTubulacao = CType(Dr("Cd_SisTubulacao"), Byte) Else .CdSisTubulacao = Nothing
                    If Not Dr("Dt_Estoque") Is DBNull.Value Then .DtEstoque = CType(Dr("Dt_Estoque"), Date) Else .DtEstoque = Nothing
                    If Not Dr("Fl_CalcFecDiario") Is DBNull.Value Then .FlCalcFecDiario = CType(Dr("Fl_CalcFecDiario"), Boolean) Else .FlCalcFecDiario = Nothing
                    If Not Dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CType(Dr("Ic_Sincronizado"), Boolean) Else .IcSincronizado = Nothing
                    If Not Dr("Qt_Entradas") Is DBNull.Value Then .QtEntradas = CType(Dr("Qt_Entradas"), Double) Else .QtEntradas = Nothing
                    If Not Dr("Qt_Estoque") Is DBNull.Value Then .QtEstoque = CType(Dr("Qt_Estoque"), Double) Else .QtEstoque = Nothing
                    If Not Dr("Qt_EstoqueAnt") Is DBNull.Value Then .QtEstoqueAnt = CType(Dr("Qt_EstoqueAnt"), Double) Else .QtEstoqueAnt = Nothing
                    If Not Dr("Qt_Perdas") Is DBNull.Value Then .QtPerdas = CType(Dr("Qt_Perdas"), Double) Else .QtPerdas = Nothing
                    If Not Dr("Qt_Saidas") Is DBNull.Value Then .QtSaidas = CType(Dr("Qt_Saidas"), Double) Else .QtSaidas = Nothing
                    If Not Dr("Qt_Sobras") Is DBNull.Value Then .QtSobras = CType(Dr("Qt_Sobras"), Double) Else .QtSobras = Nothing
                    If Not Dr("Nm_Produto") Is DBNull.Value Then .NmProduto = CType(Dr("Nm_Produto"), String) Else .NmProduto = String.Empty
                    If Not Dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CType(Dr("No_CheckSum"), Integer) Else .NoCheckSum = Nothing
                End With
                EstoqueSisTubulacao.Add(BemBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed, so the connection stays open for the caller.
            If Not Dr Is Nothing Then Dr.Close()
        End Try
        Return EstoqueSisTubulacao
    End Function

    ''' <summary>
    ''' Connection-neutral counterpart of Obter. It has the same all-defaults rejection and returns
    ''' Nothing when no row is found.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdSisTubulacao As Byte, ByRef DtEstoque As Date) As EstoqueSisTubulacaoBO

        If CdPessoaUsuaria = Nothing And CdSisTubulacao = Nothing And DtEstoque = Nothing Then
            Throw New Exception("Erro na consulta da EstoqueSisTubulacao, não foi informado o código para pesquisa")
        End If

        Dim EstoqueSisTubulacaoDAL As IEstoqueSisTubulacaoDAL = FabricaDeDados.FabricarEstoqueSisTubulacaoDAL
        Dim Dr As DbDataReader = Nothing
        Dim EstoqueSisTubulacao As EstoqueSisTubulacaoBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Dr = EstoqueSisTubulacaoDAL._obter(Me.BDados, CdPessoaUsuaria, CdSisTubulacao, DtEstoque)

            If Dr.Read Then
                Dim BemBO As New EstoqueSisTubulacaoBO(Me.BDados)
                With BemBO
                    If Not Dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CType(Dr("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = Nothing
                    If Not Dr("Cd_Produto") Is DBNull.Value Then .CdProduto = CType(Dr("Cd_Produto"), Integer) Else .CdProduto = Nothing
                    If Not Dr("Cd_SisTubulacao") Is DBNull.Value Then .CdSisTubulacao = CType(Dr("Cd_SisTubulacao"), Byte) Else .CdSisTubulacao = Nothing
                    If Not Dr("Dt_Estoque") Is DBNull.Value Then .DtEstoque = CType(Dr("Dt_Estoque"), Date) Else .DtEstoque = Nothing
                    If Not Dr("Fl_CalcFecDiario") Is DBNull.Value Then .FlCalcFecDiario = CType(Dr("Fl_CalcFecDiario"), Boolean) Else .FlCalcFecDiario = Nothing
                    If Not Dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CType(Dr("Ic_Sincronizado"), Boolean) Else .IcSincronizado = Nothing
                    If Not Dr("Qt_Entradas") Is DBNull.Value Then .QtEntradas = CType(Dr("Qt_Entradas"), Double) Else .QtEntradas = Nothing
                    If Not Dr("Qt_Estoque") Is DBNull.Value Then .QtEstoque = CType(Dr("Qt_Estoque"), Double) Else .QtEstoque = Nothing
                    If Not Dr("Qt_EstoqueAnt") Is DBNull.Value Then .QtEstoqueAnt = CType(Dr("Qt_EstoqueAnt"), Double) Else .QtEstoqueAnt = Nothing
                    If Not Dr("Qt_Perdas") Is DBNull.Value Then .QtPerdas = CType(Dr("Qt_Perdas"), Double) Else .QtPerdas = Nothing
                    If Not Dr("Qt_Saidas") Is DBNull.Value Then .QtSaidas = CType(Dr("Qt_Saidas"), Double) Else .QtSaidas = Nothing
                    If Not Dr("Qt_Sobras") Is DBNull.Value Then .QtSobras = CType(Dr("Qt_Sobras"), Double) Else .QtSobras = Nothing
                    If Not Dr("Nm_Produto") Is DBNull.Value Then .NmProduto = CType(Dr("Nm_Produto"), String) Else .NmProduto = String.Empty
                    If Not Dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CType(Dr("No_CheckSum"), Integer) Else .NoCheckSum = Nothing
                End With
                EstoqueSisTubulacao = BemBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the caller still owns the connection.
            If Not Dr Is Nothing Then Dr.Close()
        End Try
        Return EstoqueSisTubulacao
    End Function

    ''' <summary>
    ''' Saves a batch as one unit. Items whose FoiAtualizado is False are skipped. If any _salvar
    ''' throws, tx.Complete is never reached and the whole scope rolls back.
    ''' </summary>
    Public Sub Salvar(ByRef EstoqueSisTubulacaoBO As List(Of EstoqueSisTubulacaoBO))
        Try
            Me.BDados.AbrirConexao()
            ' The permission check runs on a connection that is closed again before the scope
            ' starts, so the check's own reads stay outside the transaction.
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()

            ' RequiresNew starts an independent transaction even if the caller is already inside
            ' one. This batch commits or rolls back on its own.
            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' The connection is reopened inside the scope so that every _salvar below runs
                ' while the new ambient transaction is active.
                Me.BDados.AbrirConexao()
                Dim BemBO As EstoqueSisTubulacaoBO
                For Each BemBO In EstoqueSisTubulacaoBO
                    If BemBO.FoiAtualizado Then
                        ' Each BO is rebound to this instance's BDados before saving, so it writes
                        ' through the connection opened inside the scope. This holds even if the
                        ' BO was created with another connection.
                        BemBO.DefinirBDados(Me.BDados)
                        BemBO._salvar()
                    End If
                Next
                ' Reached only after the last item saved without error. Leaving the Using block
                ' without this line discards the work.
                tx.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using block has been disposed, so the connection is closed in every
            ' exit path.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item version of the batch save. It has no FoiAtualizado check, so the BO's _salvar
    ''' always runs.
    ''' </summary>
    Public Sub Salvar(ByRef EstoqueSisTubulacaoBO As EstoqueSisTubulacaoBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()

            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                EstoqueSisTubulacaoBO.DefinirBDados(Me.BDados)
                EstoqueSisTubulacaoBO._salvar()
                tx.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty BO bound to BDados once the "Alterar" check passes. The connection is
    ''' closed in Finally before the caller uses the BO.
    ''' </summary>
    Public Function Novo() As EstoqueSisTubulacaoBO

        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Dim objBO As New EstoqueSisTubulacaoBO(Me.BDados)
            Return objBO

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Inserts one BO and returns the Integer produced by its _incluir. No TransactionScope is
    ''' used, so the insert relies on the plain open connection.
    ''' </summary>
    Public Function Incluir(ByRef EstoqueSisTubulacao As EstoqueSisTubulacaoBO) As Integer
        Try

            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            EstoqueSisTubulacao.DefinirBDados(Me.BDados)
            Return EstoqueSisTubulacao._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one BO through _alterar on the open connection, with no TransactionScope around it.
    ''' </summary>
    Public Sub Alterar(ByRef EstoqueSisTubulacao As EstoqueSisTubulacaoBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            EstoqueSisTubulacao.DefinirBDados(Me.BDados)
            EstoqueSisTubulacao._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every item in the list inside one new transaction, whatever its FoiAtualizado state.
    ''' A failure on any item rolls back all deletions made in this call.
    ''' </summary>
    Public Sub Excluir(ByRef EstoqueSisTubulacaoBO As List(Of EstoqueSisTubulacaoBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()

            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                Dim BemBO As EstoqueSisTubulacaoBO
                For Each BemBO In EstoqueSisTubulacaoBO
                    BemBO.DefinirBDados(Me.BDados)
                    BemBO._excluir()
                Next
                tx.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item delete in its own RequiresNew transaction, with the same check-close-reopen
    ''' order as the batch version.
    ''' </summary>
    Public Sub Excluir(ByRef EstoqueSisTubulacaoBO As EstoqueSisTubulacaoBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()

            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                EstoqueSisTubulacaoBO.DefinirBDados(Me.BDados)
                EstoqueSisTubulacaoBO._excluir()
                tx.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Each call creates a fresh AbastecimentoBP that shares this instance's BDados and user. Its
    ''' work therefore runs on whatever connection is currently open here.
    ''' </summary>
    Private Function _AbastecimentoBP() As AbastecimentoBP
        Return New AbastecimentoBP(Me.BDados, usuarioVO)
    End Function

    ''' <summary>
    ''' The result depends only on the method name passed in. "Consultar", "Incluir", "Alterar",
    ''' "Excluir" and "Impremir" return True; any other string throws ErroGenericoException. The
    ''' user is still loaded first through Contexto, which needs BDados open.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim flAcessoPermitido As Boolean = False
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, Me.BDados)
        Select Case dsMetodo
            Case "Consultar"
                flAcessoPermitido = True
            Case "Incluir"
                flAcessoPermitido = True
            Case "Alterar"
                flAcessoPermitido = True
            Case "Excluir"
                flAcessoPermitido = True
            Case "Impremir"
                flAcessoPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select
        Return flAcessoPermitido
    End Function

#End Region

#Region "Area de Metodos Manuais"
    ''' <summary>
    ''' Refaz o cálculo do estoque de forma manual, de um ponto especificado em diante, e também dá a opção de forçar o cálculo de fechamento do dia, de forma manual.
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Unidade Operacional que o estoque será refeito.</param>
    ''' <param name="DtInicial">Dta de Inicio do recalculo do estoque</param>
    ''' <param name="DtFechamentoDiario">Data Final do fechamento diario</param>
    ''' <param name="FlCalcFecDiario">Indica se o fechamento diário foi forçado como manual</param>
    ''' <remarks>Não mexer neste método sem consultar o desenvolvedor.</remarks>
    Public Function CalcularEstoqueSisTubulacao(ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date, ByVal DtFechamentoDiario As Date, ByVal FlCalcFecDiario As Boolean) As Integer

        ' Public entry point for the recalculation. It opens the connection, delegates to
        ' _calcularEstoqueSisTubulacao and closes the connection in Finally, returning that
        ' method's Integer result.
        Dim EstoqueSisTubulacaoDAL As IEstoqueSisTubulacaoDAL = FabricaDeDados.FabricarEstoqueSisTubulacaoDAL

        Try
            Me.BDados.AbrirConexao()

            Return _calcularEstoqueSisTubulacao(CdPessoaUsuaria, DtInicial, DtFechamentoDiario, FlCalcFecDiario)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Returns display rows for the unit and date range. Quantities are turned into text instead of
    ''' numbers.
    ''' </summary>
    Public Function ConsultarEstoqueSisTubulacao(ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date, ByVal DtFinal As Date) As List(Of Comum.EstoqueVO)
        Dim EstoqueSisTubulacaoDAL As IEstoqueSisTubulacaoDAL = FabricaDeDados.FabricarEstoqueSisTubulacaoDAL
        Dim Dr As DbDataReader = Nothing
        Dim ListaEstoque As New List(Of Comum.EstoqueVO)
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Dr = EstoqueSisTubulacaoDAL._consultarEstoqueSisTubulacao(Me.BDados, CdPessoaUsuaria, DtInicial, DtFinal)
            Do While Dr.Read()
                Dim EstoqueVO As New Comum.EstoqueVO
                With EstoqueVO
                    If Not Dr("Ds_Titulo") Is DBNull.Value Then .DsTitulo = CType(Dr("Ds_Titulo"), String) Else .DsTitulo = String.Empty
                    ' A null Cd_Produto becomes 0 and null text columns become empty strings, so
                    ' every returned VO has non-null fields.
                    If Not Dr("Cd_Produto") Is DBNull.Value Then .CdProduto = CType(Dr("Cd_Produto"), Integer) Else .CdProduto = 0
                    If Not Dr("Nm_Produto") Is DBNull.Value Then .NmProduto = CType(Dr("Nm_Produto"), String) Else .NmProduto = String.Empty
                    ' The quantity is formatted with one decimal and thousands grouping, for
                    ' example 12345.67 becomes "12,345.7". The group and decimal symbols follow
                    ' the current culture. A null quantity yields an empty string, not "0.0".
                    If Not Dr("Qt_Estoque") Is DBNull.Value Then .QtEstoque = Format(Dr("Qt_Estoque"), "###,###,##0.0") Else .QtEstoque = String.Empty
                End With
                ListaEstoque.Add(EstoqueVO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not Dr Is Nothing Then Dr.Close()
        End Try
        Return ListaEstoque
    End Function

    ''' <summary>
    ''' Obtém o Estoque Físico, via Aferição da PCP-V02P
    ''' </summary>
    Public Function ObterEstoqueFisico(ByVal CdPessoaUsuaria As Integer) As List(Of Comum.EstoqueVO)
        ' Collaborating BPs all share this BDados. Every measurement they store is written on the
        ' connection opened below.
        Dim MedidorDeTanqueBP As New MedidorDeTanqueBP(Me.BDados, Me.usuarioVO)
        Dim MedidorDeTanqueBO As MedidorDeTanqueBO
        Dim MensagemModuloSistemaBP As New MensagemModuloSistemaBP(Me.BDados, Me.usuarioVO)
        Dim ListaMensagemModuloSistemaBO As New List(Of MensagemModuloSistemaBO)
        Dim TanqueBP As New TanqueBP(Me.BDados, Me.usuarioVO)
        Dim TanqueBO As TanqueBO
        Dim MedicaoDeTanqueBP As New MedicaoDeTanqueBP(Me.BDados, Me.usuarioVO)
        Dim ListaEstoqueVO As New List(Of Comum.EstoqueVO)
        ' NoTentativas counts polling passes. QtRegistrosTotais is the number of messages expected
        ' and QtRegistrosRecebidos the number processed. NoTanqueAtual is the highest tank number
        ' handled so far, and NoTanqueForm is the tank number read from the current message.
        Dim NoTentativas As Integer = 0
        Dim QtRegistrosTotais As Integer = 0
        Dim QtRegistrosRecebidos As Integer = 0
        Dim NoTanqueAtual As Integer = 0
        Dim NoTanqueForm As Integer = 0

        Try
            Me.BDados.AbrirConexao()

            ' The gauge lookup uses Contexto.CdPessoaUsuaria, not the parameter. The parameter is
            ' used only as the unit code stored on each new measurement.
            MedidorDeTanqueBO = MedidorDeTanqueBP._obter(1, Contexto.CdPessoaUsuaria)
            If MedidorDeTanqueBO Is Nothing Then
                Throw New Exception("Não foi cadastrado medidor de tanque")
            End If

            ' Previous measurements are removed before polling, so the stored set reflects only
            ' this reading.
            MedicaoDeTanqueBP._excluirMedicaoDeTanque()

            MensagemModuloSistemaBP._incluirMensagemModuloSistema(Contexto.CdPessoaUsuaria, Nothing)
            ' The number of messages returned by this first query, made with -1 as the last
            ' argument, becomes the count of responses the loop waits for.
            ListaMensagemModuloSistemaBO = MensagemModuloSistemaBP._consultar("", "MedidorDeTanque", -1)
            QtRegistrosTotais = ListaMensagemModuloSistemaBO.Count

            'Laço usado para contagem de tentativas para receber a ultima resposta
            Do
                For Each itemMensagemPCPV02P As MensagemModuloSistemaBO In ListaMensagemModuloSistemaBO
                    If itemMensagemPCPV02P.DsRespostaMensagem <> String.Empty Then
                        ' Characters 18 and 19 of the response hold the tank number. The string is
                        ' converted implicitly to Integer, so a non-numeric pair there throws.
                        NoTanqueForm = Mid(itemMensagemPCPV02P.DsRespostaMensagem, 18, 2)

                    End If
                    'Trata o recebimento de medições repetidas pois o form não deleta o buffer ao receber uma medição do tanque.
                    If itemMensagemPCPV02P.DsRespostaMensagem <> String.Empty AndAlso NoTanqueForm > NoTanqueAtual Then
                        Dim MedicaoDeTanqueVO As New Comum.EstoqueVO

                        QtRegistrosRecebidos += 1

                        ' Only model codes 1 and 2 are handled; any other code throws before
                        ' anything is stored for that message.
                        If MedidorDeTanqueBO.CdModeloMedidorDeTanque = 1 Then
                            NoTanqueAtual = Mid(itemMensagemPCPV02P.DsRespostaMensagem, 18, 2)
                            MedicaoDeTanqueVO.NoTanque = NoTanqueAtual
                            ' For model 1, characters 12-13 and 10-11 are joined as day/month with
                            ' the current year, and characters 14-17 add hours and minutes. For
                            ' example, "0315" at positions 10-13 gives "15/03/" plus the year. The
                            ' text is parsed with the current culture and then reformatted.
                            MedicaoDeTanqueVO.DtMedicaoDoTanque = Format(CType(Mid(itemMensagemPCPV02P.DsRespostaMensagem, 12, 2) + "/" + Mid(itemMensagemPCPV02P.DsRespostaMensagem, 10, 2) + "/" + Format(Year(Now), "0000") + " " + Mid(itemMensagemPCPV02P.DsRespostaMensagem, 14, 2) + ":" + Mid(itemMensagemPCPV02P.DsRespostaMensagem, 16, 2) + ":00", Date), "dd/MM/yyy")
                            ' Model 1 carries the quantity as eight hexadecimal characters
                            ' starting at position 27. They are converted to a Single and
                            ' formatted with two decimals.
                            MedicaoDeTanqueVO.QtEstoque = Format(Comum.Conversor.ParaSingle.ConvertHexToSingle(Mid(itemMensagemPCPV02P.DsRespostaMensagem, 27, 8)), "###,###,##0.00")

                        ElseIf MedidorDeTanqueBO.CdModeloMedidorDeTanque = 2 Then
                            NoTanqueAtual = Mid(itemMensagemPCPV02P.DsRespostaMensagem, 18, 2)
                            MedicaoDeTanqueVO.NoTanque = NoTanqueAtual
                            ' Model 2 uses the same day/month positions as model 1 but no time,
                            ' and keeps the eight characters from position 26 as the quantity text
                            ' without conversion.
                            MedicaoDeTanqueVO.DtMedicaoDoTanque = Format(CType(Mid(itemMensagemPCPV02P.DsRespostaMensagem, 12, 2) + "/" + Mid(itemMensagemPCPV02P.DsRespostaMensagem, 10, 2) + "/" + Format(Year(Now), "0000"), Date), "dd/MM/yyyy")
                            MedicaoDeTanqueVO.QtEstoque = Mid(itemMensagemPCPV02P.DsRespostaMensagem, 26, 8)
                        Else
                            Throw New Exception("O CdModeloMedidorDeTanque : " + MedidorDeTanqueBO.CdModeloMedidorDeTanque.ToString + " não foi implementado os modelo valido são (1,2)")
                        End If

                        'alimentar variável , para pegar a descrição do produto.
                        TanqueBO = TanqueBP._obter(Contexto.CdPessoaUsuaria, MedicaoDeTanqueVO.NoTanque)
                        MedicaoDeTanqueVO.NmProduto = TanqueBO.NmProduto

                        'Checa a situação atual do tanque, recebendo ou parado.
                        If Mid(itemMensagemPCPV02P.DsRespostaMensagem, 21, 1) = "0" Then
                            MedicaoDeTanqueVO.IcRecebendoProduto = False
                        Else
                            MedicaoDeTanqueVO.IcRecebendoProduto = True
                        End If

                        'Grava no banco de dados a nova medição.
                        Dim MedicaoDeTanqueBO As New MedicaoDeTanqueBO(Me.BDados)
                        With MedicaoDeTanqueBO
                            .CdPessoaUsuaria = CdPessoaUsuaria
                            .CdMedidorDeTanque = MedidorDeTanqueBO.CdMedidorDeTanque
                            ' The measurement code is left as Nothing before _incluir, so the
                            ' stored key is not set here.
                            .CdMedicaoDeTanque = Nothing
                            ' The formatted date and quantity strings are converted back to Date
                            ' and to QtLitros here. They therefore have to parse again under the
                            ' current culture.
                            .DtMedicaoDoTanque = CType(MedicaoDeTanqueVO.DtMedicaoDoTanque, Date)
                            .QtLitros = MedicaoDeTanqueVO.QtEstoque
                            .IcRecebendoProduto = MedicaoDeTanqueVO.IcRecebendoProduto
                            .NoTanque = MedicaoDeTanqueVO.NoTanque
                            ._incluir()
                        End With

                        ListaEstoqueVO.Add(MedicaoDeTanqueVO)
                    End If
                Next
                ' Later passes re-read the messages with 1 as the last argument instead of -1. The
                ' same ascending tank filter then drops the readings already handled.
                ListaMensagemModuloSistemaBO = MensagemModuloSistemaBP._consultar("", "MedidorDeTanque", 1)
                NoTentativas += 1
            Loop While QtRegistrosRecebidos < QtRegistrosTotais AndAlso NoTentativas < 180
            ' Messages for the "MedidorDeTanque" module are deleted only after a normal exit from
            ' the loop; an exception skips this cleanup.
            MensagemModuloSistemaBP._excluirMensagemModuloSistema("MedidorDeTanque")

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
        Return ListaEstoqueVO
    End Function

#End Region

#Region "Metodos Friend relacionados as operacoes transacionais LMC"

    ''' <summary>
    ''' Expects BDados to be open already. The AbastecimentoBP step for the same unit runs first, so
    ''' its changes are in place before the DAL recalculation starts from DtInicial. Returns the
    ''' DAL's Integer result unchanged.
    ''' </summary>
    Friend Function _calcularEstoqueSisTubulacao(ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date, ByVal DtFechamentoDiario As Date, ByVal FlCalcFecDiario As Boolean) As Integer

        Dim EstoqueSisTubulacaoDAL As IEstoqueSisTubulacaoDAL = FabricaDeDados.FabricarEstoqueSisTubulacaoDAL

        Me._AbastecimentoBP()._seExistirAbastecimentoPendenteQueFoiEmitidoCupomMudaParaBaixado(CdPessoaUsuaria)

        Return EstoqueSisTubulacaoDAL._calcularEstoqueSistemaTubulacao(Me.BDados, CdPessoaUsuaria, DtInicial, DtFechamentoDiario, FlCalcFecDiario)

    End Function

    ''' <summary>
    ''' Connection-neutral and without an access check. It maps fewer columns than Consultar:
    ''' IcSincronizado, NmProduto and NoCheckSum are never set and keep whatever the BO constructor
    ''' gives them. CdSisTubulacao is an Integer here, unlike the Byte used elsewhere.
    ''' </summary>
    Friend Function _estoqueParaSistemaDeTubulacao(ByVal CdPessoaUsuaria As Integer, ByVal CdSisTubulacao As Integer, ByVal DtLmc As Date) As List(Of EstoqueSisTubulacaoBO)
        Dim EstoqueSisTubulacaoDAL As IEstoqueSisTubulacaoDAL = FabricaDeDados.FabricarEstoqueSisTubulacaoDAL
        Dim Dr As DbDataReader = Nothing
        Dim EstoqueSisTubulacao As New List(Of EstoqueSisTubulacaoBO)
        Try
            Dr = EstoqueSisTubulacaoDAL._estoqueParaSistemaDeTubulacao(Me.BDados, CdPessoaUsuaria, CdSisTubulacao, DtLmc)

            Do While Dr.Read()
                Dim BemBO As New EstoqueSisTubulacaoBO(Me.BDados)
                With BemBO
                    If Not Dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CType(Dr("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = Nothing
                    If Not Dr("Cd_Produto") Is DBNull.Value Then .CdProduto = CType(Dr("Cd_Produto"), Integer) Else .CdProduto = Nothing
                    If Not Dr("Cd_SisTubulacao") Is DBNull.Value Then .CdSisTubulacao = CType(Dr("Cd_SisTubulacao"), Byte) Else .CdSisTubulacao = Nothing
                    If Not Dr("Dt_Estoque") Is DBNull.Value Then .DtEstoque = CType(Dr("Dt_Estoque"), Date) Else .DtEstoque = Nothing
                    If Not Dr("Fl_CalcFecDiario") Is DBNull.Value Then .FlCalcFecDiario = CType(Dr("Fl_CalcFecDiario"), Boolean) Else .FlCalcFecDiario = Nothing
                    If Not Dr("Qt_Entradas") Is DBNull.Value Then .QtEntradas = CType(Dr("Qt_Entradas"), Double) Else .QtEntradas = Nothing
                    If Not Dr("Qt_Estoque") Is DBNull.Value Then .QtEstoque = CType(Dr("Qt_Estoque"), Double) Else .QtEstoque = Nothing
                    If Not Dr("Qt_EstoqueAnt") Is DBNull.Value Then .QtEstoqueAnt = CType(Dr("Qt_EstoqueAnt"), Double) Else .QtEstoqueAnt = Nothing
                    If Not Dr("Qt_Perdas") Is DBNull.Value Then .QtPerdas = CType(Dr("Qt_Perdas"), Double) Else .QtPerdas = Nothing
                    If Not Dr("Qt_Saidas") Is DBNull.Value Then .QtSaidas = CType(Dr("Qt_Saidas"), Double) Else .QtSaidas = Nothing
                    If Not Dr("Qt_Sobras") Is DBNull.Value Then .QtSobras = CType(Dr("Qt_Sobras"), Double) Else .QtSobras = Nothing
                End With
                EstoqueSisTubulacao.Add(BemBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the caller keeps ownership of the open connection.
            If Not Dr Is Nothing Then Dr.Close()
        End Try
        Return EstoqueSisTubulacao
    End Function

    ''' <summary>
    ''' Passes the flag as an Integer straight to the DAL, with no access check and no connection
    ''' handling. The caller must have BDados open.
    ''' </summary>
    Friend Sub _atualizarCalculoFechamentoDiarioNoEstoqueSisTubulacao(ByVal CdPessoaUsuaria As Integer, ByVal FlCalcFecDiario As Integer)
        Dim EstoqueSisTubulacaoDAL As IEstoqueSisTubulacaoDAL = FabricaDeDados.FabricarEstoqueSisTubulacaoDAL
        EstoqueSisTubulacaoDAL._atualizarCalculoFechamentoDiarioNoEstoqueSisTubulacao(Me.BDados, CdPessoaUsuaria, FlCalcFecDiario)
    End Sub

#End Region

End Class
