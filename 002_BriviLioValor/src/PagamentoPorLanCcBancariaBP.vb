' Exposes the payment-to-bank-account-entry records to the rest of the application: reading them,
' creating them, saving them and deleting them. Each public method opens the shared BancoDeDados
' connection, checks the operation through _acessoPermitido, then hands the work to the
' IPagamentoPorLanCcBancariaDAL returned by FabricaDeDados or to the PagamentoPorLanCcBancariaBO
' itself, and closes the connection in Finally. The Friend _consultar and _obter do the same reads
' but never open or close the connection, so they rely on a caller that already holds it open.
' Batch saves and deletes open a new connection inside a RequiresNew TransactionScope, so the
' whole batch commits or rolls back together.
Imports BriviLio.Valor.Comum.Constantes
Imports BriviLio.Valor.Controlador
Imports System.Runtime.InteropServices
Imports BriviLio.Valor.Comum
Imports System.ComponentModel

''' <summary>
''' Business-process class. Every public operation follows the same order: open the connection,
''' check access, do the work, close the connection.
''' </summary>
Public Class PagamentoPorLanCcBancariaBP

#Region "Construtores/Destrutor"

    ''' <summary>
    ''' Connection shared by every method here and handed to each PagamentoPorLanCcBancariaBO
    ''' through its constructor or DefinirBDados. The Friend constructor receives it already built
    ''' from the caller.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Logged-in user data. It is passed with BDados to Contexto._obterUsuario during every access
    ''' check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Construtor da Classe de Processo
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Always throws, so an instance can only be built with a module, or with an existing
        ' BancoDeDados through the Friend constructor.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe PagamentoPorLanCcBancariaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Construtor da Classe de Processo
    ''' </summary>
    ''' <param name="UsuarioVO">Dados do Usuário logado no Sistema</param>
    ''' <remarks></remarks>
    Public Sub New(ByRef NoModuloSistema As Global.BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Each listed module builds its own BancoDeDados for that same module. A module value with
        ' no matching Case assigns nothing, so _BDados keeps its default.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.BancoDados
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BancoDados, "")
            Case Comum.Enumerador.ModuloSistema.CadastroGeral
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CadastroGeral, "")
            Case Comum.Enumerador.ModuloSistema.SisValor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SisValor, "")
            Case Comum.Enumerador.ModuloSistema.SVAdministrador
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SVAdministrador, "")
            Case Comum.Enumerador.ModuloSistema.SV_Estoque
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SV_Estoque, "")
            Case Comum.Enumerador.ModuloSistema.SVAuxiliar
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SVAuxiliar, "")
            Case Comum.Enumerador.ModuloSistema.SisValorFiscal
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SisValorFiscal, "")
            Case Comum.Enumerador.ModuloSistema.SisValorContabil
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SisValorContabil, "")
            Case Comum.Enumerador.ModuloSistema.SVFin
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SVFin, "")
            Case Comum.Enumerador.ModuloSistema.SVPDV
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SVPDV, "")
            Case Comum.Enumerador.ModuloSistema.MonitorValor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MonitorValor, "")
            Case Comum.Enumerador.ModuloSistema.ADM
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ADM, "")
        End Select
        ' Stored as given and read back through the usuarioVO property whenever access is checked.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Construtor da Classe de Processo
    ''' </summary>
    ''' <param name="BDados">Recebe um objeto BancoDeDados Aberto, para que seja possível operar com o mesmo na classe BP</param>
    ''' <param name="UsuarioVO">Dados do Usuário logado no Sistema</param>
    ''' <remarks></remarks>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Shares the caller's BancoDeDados instead of creating one. Connections opened or closed
        ' here therefore affect the caller too, which the Friend _consultar and _obter depend on.
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' All methods reach the connection through this property rather than the field, so they all
    ''' see the one object set by the constructor.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    ''' <summary>
    ''' Read by _acessoPermitido to resolve the current user.
    ''' </summary>
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

#Region "Propriedades"


#Region "Andamento"
    Public Event AndamentoPagamentoPorLanCcBancaria(DsAndamento As String)


#End Region
#End Region

#Region "Métodos"


#Region "Obter"

    ''' <summary>
    ''' Procedimento de consulta de PagamentoPorLanCcBancaria que retornará o(s)(a) mesmo(a) já populado(a)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Consultar(Optional ByVal CdPagamento As Integer = 0,Optional ByVal CdPessoaUsuaria As Integer = 0,Optional ByVal NoLanCcBancaria As Integer = 0) As List(Of PagamentoPorLanCcBancariaBO)
        ' Gets the data-access object from the factory on each call. Nothing is cached between
        ' calls.
        Dim PagamentoPorLanCcBancariaDAL As IPagamentoPorLanCcBancariaDAL = FabricaDeDados.FabricarPagamentoPorLanCcBancariaDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim Result As New List(Of PagamentoPorLanCcBancariaBO)
        Try
            ' Opened before the permission check, because _acessoPermitido looks up the user
            ' through BDados and needs a live connection.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The three keys are passed to the DAL unchanged. Their defaults of 0 are forwarded as
            ' 0, and what the DAL does with a 0 is decided there.
            dr = PagamentoPorLanCcBancariaDAL._consultar(BDados, CdPagamento,CdPessoaUsuaria,NoLanCcBancaria)
            ' Builds one PagamentoPorLanCcBancariaBO per row. Each gets the same BDados, so later
            ' saves through it use this connection object.
            While dr.Read
                Dim oPagamentoPorLanCcBancaria As New PagamentoPorLanCcBancariaBO(BDados)

                With oPagamentoPorLanCcBancaria
                    ' Each column is checked for DBNull first. A NULL Cd_Pagamento gives
                    ' CdPagamento 0, and a stored 42 gives 42.
                    If dr("Cd_Pagamento") IsNot DBNull.Value Then
                                   .CdPagamento = CInt(dr("Cd_Pagamento"))
                               Else
                        .CdPagamento = 0
                    End If
            If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                                   .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                               Else
                        .CdPessoaUsuaria = 0
                    End If
            If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                                   ' A NULL Ic_Sincronizado becomes False, so unsynchronized and
                                   ' unknown rows look the same to callers.
                                   .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                               Else
                        .IcSincronizado = False
                    End If
            If dr("No_LanCcBancaria") IsNot DBNull.Value Then
                                   .NoLanCcBancaria = CInt(dr("No_LanCcBancaria"))
                               Else
                        .NoLanCcBancaria = 0
                    End If
            If dr("No_CheckSum") IsNot DBNull.Value Then
                                   ' No_CheckSum is copied as an integer the same way. A NULL
                                   ' becomes 0.
                                   .NoCheckSum = CInt(dr("No_CheckSum"))
                               Else
                        .NoCheckSum = 0
                    End If
             End With
                ' Rows are added in the order the reader returns them.
                Result.Add(oPagamentoPorLanCcBancaria)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection is closed even when the permission
            ' check or the reader throws.
            BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try
        ' When the reader returns no rows, an empty list is returned, not Nothing.
        Return Result
    End Function
    ''' <summary>
    ''' Obtem os dados de um Lote de PagamentoPorLanCcBancaria previamente cadastrado na Base de Dados
    ''' </summary>
    ''' <param name="CdPagamento">Chave primaria de PagamentoPorLanCcBancaria</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Obter(ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoLanCcBancaria As Integer) As PagamentoPorLanCcBancariaBO
        ' Rejects the call only when all three keys are 0. For example, (0, 5, 0) passes and is
        ' sent to the DAL as is.
        If (CdPagamento = 0 And CdPessoaUsuaria = 0 And NoLanCcBancaria = 0) Then
            Throw New System.Exception("Erro na consulta da PagamentoPorLanCcBancaria, não foi informado o código para pesquisa")
        End If
        Dim PagamentoPorLanCcBancariaDAL As IPagamentoPorLanCcBancariaDAL = FabricaDeDados.FabricarPagamentoPorLanCcBancariaDAL
        Dim dr As Common.DbDataReader
        Dim oPagamentoPorLanCcBancaria As PagamentoPorLanCcBancariaBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Uses the DAL's single-record query, unlike Consultar, which uses the list query.
            dr = PagamentoPorLanCcBancariaDAL._obter(BDados, CdPagamento,CdPessoaUsuaria,NoLanCcBancaria)
            ' Only the first row is read. Any further rows from the reader are ignored.
            If dr.Read Then
                oPagamentoPorLanCcBancaria = New PagamentoPorLanCcBancariaBO(BDados)

                With oPagamentoPorLanCcBancaria 
                    If dr("Cd_Pagamento") IsNot DBNull.Value Then
                                   .CdPagamento = CInt(dr("Cd_Pagamento"))
                               Else
                        .CdPagamento = 0
                    End If
            If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                                   .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                               Else
                        .CdPessoaUsuaria = 0
                    End If
            ' The same NULL-to-default mapping as Consultar: 0 for the integer columns, False for
            ' Ic_Sincronizado.
            If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                                   .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                               Else
                        .IcSincronizado = False
                    End If
            If dr("No_LanCcBancaria") IsNot DBNull.Value Then
                                   .NoLanCcBancaria = CInt(dr("No_LanCcBancaria"))
                               Else
                        .NoLanCcBancaria = 0
                    End If
            If dr("No_CheckSum") IsNot DBNull.Value Then
                                   .NoCheckSum = CInt(dr("No_CheckSum"))
                               Else
                        .NoCheckSum = 0
                    End If
             End With

            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try
        ' Returns Nothing when no row matched, so callers must test for Nothing before using the
        ' result.
        Return oPagamentoPorLanCcBancaria
    End Function
#End Region

#Region "Consultar"


#Region "Métodos Internos"


    ''' <summary>
    ''' Procedimento de consulta de PagamentoPorLanCcBancaria que retornará o(s)(a) mesmo(a) já populado(a)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function _consultar(Optional ByVal CdPagamento As Integer = 0,Optional ByVal CdPessoaUsuaria As Integer = 0,Optional ByVal NoLanCcBancaria As Integer = 0) As List(Of PagamentoPorLanCcBancariaBO)
        ' Same read as Consultar without opening or closing the connection. It is meant for a
        ' caller that shares this BDados and has already opened it.
        Dim PagamentoPorLanCcBancariaDAL As IPagamentoPorLanCcBancariaDAL = FabricaDeDados.FabricarPagamentoPorLanCcBancariaDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim Result As New List(Of PagamentoPorLanCcBancariaBO)
        Try
            ' The access check still runs and reaches the database through BDados, so the
            ' connection must already be open here.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = PagamentoPorLanCcBancariaDAL._consultar(BDados, CdPagamento,CdPessoaUsuaria,NoLanCcBancaria)
            While dr.Read
                Dim oPagamentoPorLanCcBancaria As New PagamentoPorLanCcBancariaBO(BDados)

                With oPagamentoPorLanCcBancaria
                    If dr("Cd_Pagamento") IsNot DBNull.Value Then
                                   .CdPagamento = CInt(dr("Cd_Pagamento"))
                               Else
                        .CdPagamento = 0
                    End If
            If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                                   .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                               Else
                        .CdPessoaUsuaria = 0
                    End If
            If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                                   .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                               Else
                        .IcSincronizado = False
                    End If
            If dr("No_LanCcBancaria") IsNot DBNull.Value Then
                                   .NoLanCcBancaria = CInt(dr("No_LanCcBancaria"))
                               Else
                        .NoLanCcBancaria = 0
                    End If
            If dr("No_CheckSum") IsNot DBNull.Value Then
                                   .NoCheckSum = CInt(dr("No_CheckSum"))
                               Else
                        .NoCheckSum = 0
                    End If
             End With
                ' Each mapped row is appended. No rows leaves the list empty.
                Result.Add(oPagamentoPorLanCcBancaria)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed. The connection stays under the caller's control.
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Obtem os dados de um Lote de PagamentoPorLanCcBancaria previamente cadastrado na Base de Dados
    ''' </summary>
    ''' <param name="CdPagamento">Chave primaria de PagamentoPorLanCcBancaria</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function _obter(ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoLanCcBancaria As Integer) As PagamentoPorLanCcBancariaBO
        ' Same all-zero guard as Obter: at least one of the three keys must be non-zero.
        If (CdPagamento = 0 And CdPessoaUsuaria = 0 And NoLanCcBancaria = 0) Then
            Throw New System.Exception("Erro na consulta da PagamentoPorLanCcBancaria, não foi informado o código para pesquisa")
        End If
        Dim PagamentoPorLanCcBancariaDAL As IPagamentoPorLanCcBancariaDAL = FabricaDeDados.FabricarPagamentoPorLanCcBancariaDAL
        Dim dr As Common.DbDataReader
        Dim oPagamentoPorLanCcBancaria As PagamentoPorLanCcBancariaBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Runs on the caller's open connection, which lets it be used inside a transaction the
            ' caller started.
            dr = PagamentoPorLanCcBancariaDAL._obter(BDados, CdPagamento,CdPessoaUsuaria,NoLanCcBancaria)
            If dr.Read Then
                oPagamentoPorLanCcBancaria = New PagamentoPorLanCcBancariaBO(BDados)

                With oPagamentoPorLanCcBancaria 
                    If dr("Cd_Pagamento") IsNot DBNull.Value Then
                                   .CdPagamento = CInt(dr("Cd_Pagamento"))
                               Else
                        .CdPagamento = 0
                    End If
            If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                                   .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                               Else
                        .CdPessoaUsuaria = 0
                    End If
            If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                                   .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                               Else
                        .IcSincronizado = False
                    End If
            If dr("No_LanCcBancaria") IsNot DBNull.Value Then
                                   .NoLanCcBancaria = CInt(dr("No_LanCcBancaria"))
                               Else
                        .NoLanCcBancaria = 0
                    End If
            If dr("No_CheckSum") IsNot DBNull.Value Then
                                   .NoCheckSum = CInt(dr("No_CheckSum"))
                               Else
                        .NoCheckSum = 0
                    End If
             End With

            End If
        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try
        ' Nothing when no row matched.
        Return oPagamentoPorLanCcBancaria
    End Function
#End Region

#End Region

#Region "Salvar"

    ''' <summary>
    ''' Salva uma lista de PagamentoPorLanCcBancaria na Base de Dados
    ''' </summary>
    ''' <param name="PagamentoPorLanCcBancariaBO">Lista de PagamentoPorLanCcBancaria a salvar</param>
    ''' <remarks></remarks>
    Public Sub Salvar(ByRef PagamentoPorLanCcBancariaBO As List(Of PagamentoPorLanCcBancariaBO))
        Try
            ' A connection is opened only so _acessoPermitido can look up the user. It is closed
            ' again before the transaction starts.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closed here so the next open happens inside the TransactionScope and the connection
            ' joins that ambient transaction.
            BDados.FecharConexao()
            ' RequiresNew starts a fresh transaction even if the caller is already inside one, so
            ' this batch commits or rolls back on its own.
            Using Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                ' This connection is opened inside the scope, so every _salvar below runs in the
                ' same transaction.
                BDados.AbrirConexao()
                For Each oPagamentoPorLanCcBancaria As PagamentoPorLanCcBancariaBO In PagamentoPorLanCcBancariaBO

                    ' Only objects whose FoiAtualizado returns True are written. Unchanged items
                    ' are skipped without touching the database.
                    If oPagamentoPorLanCcBancaria.FoiAtualizado() Then
                        ' Gives the object this transaction's connection before it saves itself.
                        oPagamentoPorLanCcBancaria.DefinirBDados(BDados)
                        oPagamentoPorLanCcBancaria._salvar()
                    End If

                Next
                ' Without Complete, disposing the scope rolls back every save in the loop. A throw
                ' from any item therefore undoes the earlier ones.
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using block has disposed the scope, closing the connection whether
            ' the batch committed or not.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Salva uma PagamentoPorLanCcBancaria na Base de Dados
    ''' </summary>
    ''' <param name="PagamentoPorLanCcBancariaBO">PagamentoPorLanCcBancaria a salvar</param>
    ''' <remarks></remarks>
    Public Sub Salvar(ByRef PagamentoPorLanCcBancariaBO As PagamentoPorLanCcBancariaBO)
        Try
            ' Same open, check, close sequence as the list overload, so the save itself runs on a
            ' connection opened inside the scope.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Unlike the list overload, this save does not test FoiAtualizado; _salvar is
                ' always called.
                With PagamentoPorLanCcBancariaBO
                    .DefinirBDados(BDados)
                    ._salvar()
                End With
                ' The save is committed only if _salvar returns without throwing.
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region "Criar"
    Public Function Novo() As PagamentoPorLanCcBancariaBO
        Try
            ' The connection is opened only for the permission check. The new object is tied to
            ' BDados but is not written to the database.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The returned object carries BDados so it can later save itself. Finally still closes
            ' the connection after this Return value is built.
            Return New PagamentoPorLanCcBancariaBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
#End Region

#Region "Incluir"
    Public Function Incluir(ByRef PagamentoPorLanCcBancaria As PagamentoPorLanCcBancariaBO) As Integer
        Try
            ' No TransactionScope is used here, so the insert follows whatever transaction, if
            ' any, the caller has open.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            With PagamentoPorLanCcBancaria
                .DefinirBDados(BDados)
                ' Returns the integer produced by the object's _incluir. Finally closes the
                ' connection once that value has been obtained.
                Return ._incluir()
            End With
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
#End Region

#Region "Alterar"
    Public Sub Alterar(ByRef PagamentoPorLanCcBancaria As PagamentoPorLanCcBancariaBO)
        Try
            ' Checked as "Alterar", the same name Salvar and Novo check.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            With PagamentoPorLanCcBancaria
                .DefinirBDados(BDados)
                ' The update runs on the open connection without a transaction scope of its own.
                ._alterar()
            End With
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region "Excluir"

    ''' <summary>
    ''' Exclui uma lista de PagamentoPorLanCcBancaria da Base de Dados
    ''' </summary>
    ''' <param name="PagamentoPorLanCcBancariaBO">Lista de PagamentoPorLanCcBancaria a excluir</param>
    ''' <remarks></remarks>
    Public Sub Excluir(ByRef PagamentoPorLanCcBancariaBO As List(Of PagamentoPorLanCcBancariaBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            ' Same permission-then-reopen pattern as Salvar, so each deletion runs on a connection
            ' enlisted in the new transaction.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Every item in the list is deleted. There is no FoiAtualizado filter as in
                ' Salvar.
                For Each oPagamentoPorLanCcBancaria As PagamentoPorLanCcBancariaBO In PagamentoPorLanCcBancariaBO
                    oPagamentoPorLanCcBancaria.DefinirBDados(BDados)
                    oPagamentoPorLanCcBancaria._excluir()
                Next
                ' A throw from any _excluir skips Complete, so all deletions in the list are
                ' rolled back together.
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Exclui uma PagamentoPorLanCcBancaria da Base de Dados
    ''' </summary>
    ''' <param name="PagamentoPorLanCcBancariaBO">PagamentoPorLanCcBancaria a excluir</param>
    ''' <remarks></remarks>
    Public Sub Excluir(ByRef PagamentoPorLanCcBancariaBO As PagamentoPorLanCcBancariaBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            ' The single-object delete uses its own RequiresNew transaction, just like the list
            ' version.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                With PagamentoPorLanCcBancariaBO
                    .DefinirBDados(BDados)
                    ._excluir()
                End With
                ' Commits the single deletion only after _excluir finishes without throwing.
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


#End Region

#Region "Controle de Acesso"

    ''' <summary>
    ''' Função responsável por avaliar as permissões do usuário logado no sistema
    ''' para executar determinado Método
    ''' </summary>
    ''' <returns>TRUE se o usuário logado tiver permissão para executar o método</returns>
    ''' <remarks></remarks>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        ' Starts False and is set True by any recognized operation name.
        Dim Result As Boolean = False
        ' The user is resolved through the current connection before the name is checked, so every
        ' caller must have BDados open first.
        Dim oContexto As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
            ' The match is exact and case-sensitive: "Consultar", "Incluir", "Alterar", "Excluir"
            ' and "Impremir" each return True.
            Select Case dsMetodo
                Case "Consultar"
                    Result = True
                Case "Incluir"
                    Result = True
                Case "Alterar"
                    Result = True
                Case "Excluir"
                    Result = True
                Case "Impremir"
                    Result = True
                Case Else
                    ' Any other name throws instead of returning False, so the callers' own "no
                    ' permission" exceptions are raised only if this function returns False.
                    Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
            End Select
        ' For the five accepted names this is True.
        Return Result
    End Function

#End Region

#End Region

End Class
