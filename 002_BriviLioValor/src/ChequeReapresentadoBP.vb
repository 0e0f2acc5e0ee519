' Loads and writes cheque records for a chosen system module, turning DAL data readers into
' ChequeReapresentadoBO objects and sending writes through each object's own _salvar, _incluir,
' _alterar and _excluir methods. Every instance holds one BancoDeDados in _BDados and hands it to
' each object it creates or writes. Public methods open that connection, check _acessoPermitido,
' do the work and close the connection in Finally; the Friend methods assume the caller already
' has it open. Multi-record writes run inside a TransactionScope, so any exception leaves the
' scope uncompleted and the work rolls back. SalvarChequeReapresentado and
' ExcluirChequeReapresentado keep each cheque record and its two bank-account entries (one debit,
' one deposit) saved or deleted together.
Option Strict Off
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Imports System.Transactions

''' <summary>
''' Option Strict Off above lets reader values of type Object go straight into the typed BO
''' properties. A bad value therefore fails only at run time, inside the Try blocks, and is rethrown
''' to the caller.
''' </summary>
Public Class ChequeReapresentadoBP

#Region " Construtores "

    ''' <summary>
    ''' Inicializa uma nova instância da classe que encapsula regras de negócio para Chamada de ChequeReapresentado
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' The parameterless constructor always throws, so an instance must be built with a module
        ' and user, or through the Friend constructor with a shared BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ChequeReapresentadoBP sem informar o módulo do Sistema")

    End Sub

    ''' <summary>
    ''' Inicializa uma nova instância da classe que encapsula regras de negócio para manipulação de ChequeReapresentado
    ''' </summary>
    ''' <param name="NoModuloSistema"></param>
    ''' <param name="UsuarioVO"></param>
    ''' <remarks></remarks>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)


        ' Each listed module gets a BancoDeDados for that same module with an empty second
        ' argument. For any module value not listed here, _BDados stays Nothing, and the first
        ' AbrirConexao call in any method would then fail.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Banco
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Banco, "")
            Case Comum.Enumerador.ModuloSistema.ContasAReceber
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ContasAReceber, "")
            Case Comum.Enumerador.ModuloSistema.ContasAPagar
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ContasAPagar, "")
            Case Comum.Enumerador.ModuloSistema.Tesouraria
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Tesouraria, "")
            Case Comum.Enumerador.ModuloSistema.Fatura
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fatura, "")
            Case Comum.Enumerador.ModuloSistema.NotaFiscal
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NotaFiscal, "")
            Case Comum.Enumerador.ModuloSistema.OrcamentoTransporte
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.OrcamentoTransporte, "")
            Case Comum.Enumerador.ModuloSistema.CTe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTe, "")
            Case Comum.Enumerador.ModuloSistema.Juridico
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Juridico, "")
            Case Comum.Enumerador.ModuloSistema.MobileTrust
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MobileTrust, "")
            Case Comum.Enumerador.ModuloSistema.Recebimento
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Recebimento, "")
        End Select

        ' The user is kept so that _acessoPermitido can resolve it through Contexto on every call.
        Me._usuarioVO = UsuarioVO


    End Sub

    ''' <summary>
    ''' Reuses the caller's BancoDeDados rather than creating one, so both objects share one
    ''' connection. This is what lets the Friend _consultar and _obter run without opening it
    ''' themselves.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)

        _BDados = BDados
        Me._usuarioVO = UsuarioVO

    End Sub

#End Region

#Region " Propriedades "

    ''' <summary>
    ''' The user passed to the constructor, read back through usuarioVO for permission lookups.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
    ''' <summary>
    ''' The one database object shared by this class and by every ChequeReapresentadoBO it builds or
    ''' writes.
    ''' </summary>
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Exposes the shared connection object. Every method in the class opens and closes it through
    ''' this property.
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

#End Region

    Public Event AndamentoChequeReapresentado(ByVal DsAndamento As String)

#Region " Consultar "

    ''' <summary>
    ''' Retorna uma Coleção List(Of ChequeReapresentadoBO) baseado nos filtros passados por parâmetro.
    ''' </summary>
    ''' <param name="CdDevolucao">Pode ser utilizado como filtro. Caso não seja desejado filtrar por esse campo, não informe o parâmetro.</param>
    ''' <param name="CdPessoaUsuaria">Pode ser utilizado como filtro. Caso não seja desejado filtrar por esse campo, não informe o parâmetro.</param>
    ''' <param name="DtDeposito">Pode ser utilizado como filtro. Caso não seja desejado filtrar por esse campo, não informe o parâmetro.</param>
    ''' <returns>Coleção de objetos ChequeReapresentadoBO</returns>
    ''' <remarks></remarks>
    Public Function Consultar(Optional ByVal CdDevolucao As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal DtDeposito As Date = Nothing, Optional ByVal VlCheque As Decimal = 0) As System.Collections.Generic.List(Of ChequeReapresentadoBO)

        ' A fresh DAL comes from the factory on each call, so no DAL state is shared between
        ' calls.
        Dim _chequeReapresentadoDAL As IChequeReapresentadoDAL = FabricaDeDados.FabricarChequeReapresentadoDAL
        Dim _dataReader As DbDataReader = Nothing
        Dim _listaChequeReapresentadoBO As New System.Collections.Generic.List(Of ChequeReapresentadoBO)

        ' The connection must be open before the permission check, since _acessoPermitido loads
        ' the user through the same BDados.
        Try

            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")


            ' Defaults of 0 or Nothing go to the DAL unchanged. Whether a zero value means "no
            ' filter" is decided in the DAL, not here.
            _dataReader = _chequeReapresentadoDAL._consultar(Me.BDados, CdDevolucao, CdPessoaUsuaria, DtDeposito, VlCheque)
            ' Each row becomes one BO bound to the same BDados, so later writes on these objects
            ' use this connection object.
            Do While _dataReader.Read
                Dim _chequeReapresentadoLido As New ChequeReapresentadoBO(Me.BDados)
                With _chequeReapresentadoLido
                    ' Every nullable column falls back to a fixed default: 0 for codes and
                    ' numbers, String.Empty for the history text, Nothing for dates and False for
                    ' the synchronised flag. For example, a row with a null Vl_Cheque yields
                    ' VlCheque = 0.0D.
                    If _dataReader("Cd_Agencia") IsNot DBNull.Value Then .CdAgencia = _dataReader("Cd_Agencia") Else .CdAgencia = 0
                    If _dataReader("Cd_Banco") IsNot DBNull.Value Then .CdBanco = _dataReader("Cd_Banco") Else .CdBanco = 0
                    If _dataReader("Cd_Conta") IsNot DBNull.Value Then .CdConta = _dataReader("Cd_Conta") Else .CdConta = 0
                    If _dataReader("Cd_Devolucao") IsNot DBNull.Value Then .CdDevolucao = _dataReader("Cd_Devolucao") Else .CdDevolucao = 0
                    If _dataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = _dataReader("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If _dataReader("Ds_Historico") IsNot DBNull.Value Then .DsHistorico = _dataReader("Ds_Historico") Else .DsHistorico = String.Empty
                    If _dataReader("Dt_Debito") IsNot DBNull.Value Then .DtDebito = _dataReader("Dt_Debito") Else .DtDebito = Nothing
                    If _dataReader("Dt_Deposito") IsNot DBNull.Value Then .DtDeposito = _dataReader("Dt_Deposito") Else .DtDeposito = Nothing
                    If _dataReader("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = _dataReader("Ic_Sincronizado") Else .IcSincronizado = False
                    If _dataReader("No_LanCcBancariaDebito") IsNot DBNull.Value Then .NoLanCcBancariaDebito = _dataReader("No_LanCcBancariaDebito") Else .NoLanCcBancariaDebito = 0
                    If _dataReader("No_LanCcBancariaDeposito") IsNot DBNull.Value Then .NoLanCcBancariaDeposito = _dataReader("No_LanCcBancariaDeposito") Else .NoLanCcBancariaDeposito = 0
                    If _dataReader("Vl_Cheque") IsNot DBNull.Value Then .VlCheque = _dataReader("Vl_Cheque") Else .VlCheque = 0.0D
                    If _dataReader("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = _dataReader("No_CheckSum") Else .NoCheckSum = 0
                End With
                _listaChequeReapresentadoBO.Add(_chequeReapresentadoLido)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' The Finally block closes both the connection and the reader whether the read
            ' succeeded or threw, so a caller never receives an open reader.
            Me.BDados.FecharConexao()
            If _dataReader IsNot Nothing Then _dataReader.Close()
        End Try

        ' When no rows match, the result is an empty list, never Nothing.
        Return _listaChequeReapresentadoBO

    End Function

    ''' <summary>
    ''' Retorna um objeto do ChequeReapresentadoBO
    ''' </summary>
    ''' <param name="CdDevolucao"></param>
    ''' <returns>Objeto do ChequeReapresentadoBO ou Nothing</returns>
    ''' <remarks>Você deverá informar somente um dos parâmetros.</remarks>
    Public Function Obter(ByRef CdDevolucao As Integer, ByRef CdPessoaUsuaria As Integer) As ChequeReapresentadoBO

        ' An Integer compared with Nothing is compared with 0, so this throws only when both codes
        ' are 0. For example, (0, 5) passes and is sent to the DAL with a zero devolution code.
        If CdDevolucao = Nothing And CdPessoaUsuaria = Nothing Then Throw New Exception("Erro na consulta da ChequeReapresentado, não foi informado o código para pesquisa")

        Dim _chequeReapresentadoDAL As IChequeReapresentadoDAL = FabricaDeDados.FabricarChequeReapresentadoDAL
        Dim _dataReader As DbDataReader
        Dim _ChequeReapresentadoBO As ChequeReapresentadoBO = Nothing

        Try

            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' Only the first row is read. Any further rows the DAL returns are ignored.
            _dataReader = _chequeReapresentadoDAL._obter(Me.BDados, CdDevolucao, CdPessoaUsuaria)

            If _dataReader.Read Then
                Dim _chequeReapresentadoLido As New ChequeReapresentadoBO(Me.BDados)
                With _chequeReapresentadoLido
                    If _dataReader("Cd_Agencia") IsNot DBNull.Value Then .CdAgencia = _dataReader("Cd_Agencia") Else .CdAgencia = 0
                    If _dataReader("Cd_Banco") IsNot DBNull.Value Then .CdBanco = _dataReader("Cd_Banco") Else .CdBanco = 0
                    If _dataReader("Cd_Conta") IsNot DBNull.Value Then .CdConta = _dataReader("Cd_Conta") Else .CdConta = 0
                    If _dataReader("Cd_Devolucao") IsNot DBNull.Value Then .CdDevolucao = _dataReader("Cd_Devolucao") Else .CdDevolucao = 0
                    If _dataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = _dataReader("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If _dataReader("Ds_Historico") IsNot DBNull.Value Then .DsHistorico = _dataReader("Ds_Historico") Else .DsHistorico = String.Empty
                    If _dataReader("Dt_Debito") IsNot DBNull.Value Then .DtDebito = _dataReader("Dt_Debito") Else .DtDebito = Nothing
                    If _dataReader("Dt_Deposito") IsNot DBNull.Value Then .DtDeposito = _dataReader("Dt_Deposito") Else .DtDeposito = Nothing
                    If _dataReader("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = _dataReader("Ic_Sincronizado") Else .IcSincronizado = False
                    If _dataReader("No_LanCcBancariaDebito") IsNot DBNull.Value Then .NoLanCcBancariaDebito = _dataReader("No_LanCcBancariaDebito") Else .NoLanCcBancariaDebito = 0
                    If _dataReader("No_LanCcBancariaDeposito") IsNot DBNull.Value Then .NoLanCcBancariaDeposito = _dataReader("No_LanCcBancariaDeposito") Else .NoLanCcBancariaDeposito = 0
                    If _dataReader("Vl_Cheque") IsNot DBNull.Value Then .VlCheque = _dataReader("Vl_Cheque") Else .VlCheque = 0.0D
                    If _dataReader("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = _dataReader("No_CheckSum") Else .NoCheckSum = 0
                End With
                _ChequeReapresentadoBO = _chequeReapresentadoLido
            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If _dataReader IsNot Nothing Then _dataReader.Close()
        End Try

        ' Returns Nothing when the reader has no row.
        Return _ChequeReapresentadoBO

    End Function

    ''' <summary>
    ''' Retorna uma Coleção List(Of ChequeReapresentadoBO) baseado nos filtros passados por parâmetro.
    ''' </summary>
    ''' <param name="CdDevolucao">Pode ser utilizado como filtro. Caso não seja desejado filtrar por esse campo, não informe o parâmetro.</param>
    ''' <returns>Coleção de objetos ChequeReapresentadoBO</returns>
    ''' <remarks></remarks>
    Friend Function _consultar(Optional ByVal CdDevolucao As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = Nothing) As System.Collections.Generic.List(Of ChequeReapresentadoBO)

        ' This Friend variant never opens or closes the connection. The caller must already have
        ' BDados open, typically through the shared-connection constructor.
        Dim _chequeReapresentadoDAL As IChequeReapresentadoDAL = FabricaDeDados.FabricarChequeReapresentadoDAL()
        Dim _dataReader As DbDataReader = Nothing
        Dim _listaChequeReapresentadoBO As New System.Collections.Generic.List(Of ChequeReapresentadoBO)

        Try

            ' The permission lookup still runs and uses the caller's already-open connection.
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' Only the devolution and user filters are available here; the deposit date and cheque
            ' value are always passed as Nothing.
            _dataReader = _chequeReapresentadoDAL._consultar(Me.BDados, CdDevolucao, CdPessoaUsuaria, Nothing, Nothing)
            Do While _dataReader.Read
                Dim _chequeReapresentadoLido As New ChequeReapresentadoBO(Me.BDados)
                With _chequeReapresentadoLido
                    If _dataReader("Cd_Agencia") IsNot DBNull.Value Then .CdAgencia = _dataReader("Cd_Agencia") Else .CdAgencia = 0
                    If _dataReader("Cd_Banco") IsNot DBNull.Value Then .CdBanco = _dataReader("Cd_Banco") Else .CdBanco = 0
                    If _dataReader("Cd_Conta") IsNot DBNull.Value Then .CdConta = _dataReader("Cd_Conta") Else .CdConta = 0
                    If _dataReader("Cd_Devolucao") IsNot DBNull.Value Then .CdDevolucao = _dataReader("Cd_Devolucao") Else .CdDevolucao = 0
                    If _dataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = _dataReader("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If _dataReader("Ds_Historico") IsNot DBNull.Value Then .DsHistorico = _dataReader("Ds_Historico") Else .DsHistorico = String.Empty
                    If _dataReader("Dt_Debito") IsNot DBNull.Value Then .DtDebito = _dataReader("Dt_Debito") Else .DtDebito = Nothing
                    If _dataReader("Dt_Deposito") IsNot DBNull.Value Then .DtDeposito = _dataReader("Dt_Deposito") Else .DtDeposito = Nothing
                    If _dataReader("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = _dataReader("Ic_Sincronizado") Else .IcSincronizado = False
                    If _dataReader("No_LanCcBancariaDebito") IsNot DBNull.Value Then .NoLanCcBancariaDebito = _dataReader("No_LanCcBancariaDebito") Else .NoLanCcBancariaDebito = 0
                    If _dataReader("No_LanCcBancariaDeposito") IsNot DBNull.Value Then .NoLanCcBancariaDeposito = _dataReader("No_LanCcBancariaDeposito") Else .NoLanCcBancariaDeposito = 0
                    If _dataReader("Vl_Cheque") IsNot DBNull.Value Then .VlCheque = _dataReader("Vl_Cheque") Else .VlCheque = 0.0D
                    If _dataReader("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = _dataReader("No_CheckSum") Else .NoCheckSum = 0
                End With
                _listaChequeReapresentadoBO.Add(_chequeReapresentadoLido)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here, so the caller's connection stays open for further
            ' work.
            If _dataReader IsNot Nothing Then _dataReader.Close()
        End Try

        Return _listaChequeReapresentadoBO

    End Function

    ''' <summary>
    ''' Retorna um objeto do ChequeReapresentadoBO
    ''' </summary>
    ''' <returns>Objeto do ChequeReapresentadoBO ou Nothing</returns>
    ''' <remarks></remarks>
    Friend Function _obter(ByRef CdDevolucao As Integer, ByRef CdPessoaUsuaria As Integer) As ChequeReapresentadoBO

        ' Same rule as Obter: the call throws only when both codes equal 0.
        If CdDevolucao = Nothing And CdPessoaUsuaria = Nothing Then Throw New Exception("Erro na consulta da ChequeReapresentado, não foi informado o código para pesquisa")

        Dim _chequeReapresentadoDAL As IChequeReapresentadoDAL = FabricaDeDados.FabricarChequeReapresentadoDAL()
        Dim _dataReader As DbDataReader
        Dim _ChequeReapresentadoBO As ChequeReapresentadoBO = Nothing

        Try

            ' The connection is not opened here, so the caller must already hold it open.
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            _dataReader = _chequeReapresentadoDAL._obter(Me.BDados, CdDevolucao, CdPessoaUsuaria)
            ' The first row, if there is one, is mapped with the same null defaults as the public
            ' methods. With no row, the method returns Nothing.
            If _dataReader.Read Then
                Dim _chequeReapresentadoLido As New ChequeReapresentadoBO(Me.BDados)
                With _chequeReapresentadoLido
                    If _dataReader("Cd_Agencia") IsNot DBNull.Value Then .CdAgencia = _dataReader("Cd_Agencia") Else .CdAgencia = 0
                    If _dataReader("Cd_Banco") IsNot DBNull.Value Then .CdBanco = _dataReader("Cd_Banco") Else .CdBanco = 0
                    If _dataReader("Cd_Conta") IsNot DBNull.Value Then .CdConta = _dataReader("Cd_Conta") Else .CdConta = 0
                    If _dataReader("Cd_Devolucao") IsNot DBNull.Value Then .CdDevolucao = _dataReader("Cd_Devolucao") Else .CdDevolucao = 0
                    If _dataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = _dataReader("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If _dataReader("Ds_Historico") IsNot DBNull.Value Then .DsHistorico = _dataReader("Ds_Historico") Else .DsHistorico = String.Empty
                    If _dataReader("Dt_Debito") IsNot DBNull.Value Then .DtDebito = _dataReader("Dt_Debito") Else .DtDebito = Nothing
                    If _dataReader("Dt_Deposito") IsNot DBNull.Value Then .DtDeposito = _dataReader("Dt_Deposito") Else .DtDeposito = Nothing
                    If _dataReader("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = _dataReader("Ic_Sincronizado") Else .IcSincronizado = False
                    If _dataReader("No_LanCcBancariaDebito") IsNot DBNull.Value Then .NoLanCcBancariaDebito = _dataReader("No_LanCcBancariaDebito") Else .NoLanCcBancariaDebito = 0
                    If _dataReader("No_LanCcBancariaDeposito") IsNot DBNull.Value Then .NoLanCcBancariaDeposito = _dataReader("No_LanCcBancariaDeposito") Else .NoLanCcBancariaDeposito = 0
                    If _dataReader("Vl_Cheque") IsNot DBNull.Value Then .VlCheque = _dataReader("Vl_Cheque") Else .VlCheque = 0.0D
                    If _dataReader("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = _dataReader("No_CheckSum") Else .NoCheckSum = 0
                End With
                _ChequeReapresentadoBO = _chequeReapresentadoLido
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If _dataReader IsNot Nothing Then _dataReader.Close()
        End Try

        Return _ChequeReapresentadoBO

    End Function


#End Region

#Region " Salvar "

    ''' <summary>
    ''' Saves a batch of cheque objects in a single new transaction, so either every changed item is
    ''' saved or none is.
    ''' </summary>
    Public Sub Salvar(ByRef ChequeReapresentadoBO As List(Of ChequeReapresentadoBO))

        Try

            ' The permission check runs on a plain connection before the transaction starts.
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            ' The connection is closed before the scope is created, so the reopen inside the scope
            ' happens under the new ambient transaction.
            Me.BDados.FecharConexao()

            ' RequiresNew starts a transaction separate from any the caller may already have, so
            ' this batch commits or rolls back on its own.
            Using _scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Opening inside the Using block is what places the connection in the scope's
                ' transaction.
                Me.BDados.AbrirConexao()

                For Each _ChequeReapresentado As ChequeReapresentadoBO In ChequeReapresentadoBO
                    ' Items whose FoiAtualizado is False are skipped. An empty list, or a list
                    ' with no changed items, completes the scope without writing anything.
                    If _ChequeReapresentado.FoiAtualizado Then
                        ' Each item is rebound to this instance's BDados before saving, whatever
                        ' connection it carried before.
                        _ChequeReapresentado.DefinirBDados(Me.BDados)
                        _ChequeReapresentado._salvar()
                    End If
                Next

                ' Complete is reached only if every _salvar succeeded. If it is skipped because of
                ' an exception, disposing the scope rolls the batch back.
                _scope.Complete()
            End Using


        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection reopened inside the scope, on success or failure.
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-object form of Salvar. It uses the same close, reopen-in-scope pattern, but saves the
    ''' object without checking FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef ChequeReapresentadoBO As ChequeReapresentadoBO)

        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            Me.BDados.FecharConexao()

            ' A new transaction wraps the one save, so a failure inside _salvar leaves nothing
            ' committed.
            Using _scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ChequeReapresentadoBO.DefinirBDados(Me.BDados)
                ChequeReapresentadoBO._salvar()
                _scope.Complete()
            End Using


        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

#End Region

#Region " Novo "

    ''' <summary>
    ''' Returns an unsaved object bound to this instance's BDados, after checking the "Incluir"
    ''' permission.
    ''' </summary>
    Public Function Novo() As ChequeReapresentadoBO

        Try

            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            ' The Finally block closes the connection after the new object has been built. The
            ' returned object keeps only the BancoDeDados reference, not an open connection.
            Return New ChequeReapresentadoBO(Me.BDados)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

#End Region

#Region " Incluir "

    ''' <summary>
    ''' Inserts one object without a TransactionScope and returns whatever integer the object's
    ''' _incluir produces.
    ''' </summary>
    Public Function Incluir(ByRef ChequeReapresentado As ChequeReapresentadoBO) As Integer

        Try

            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

            ChequeReapresentado.DefinirBDados(Me.BDados)
            ' No transaction wraps this call, so any partial work done inside _incluir is not
            ' rolled back here.
            Return ChequeReapresentado._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Updates one object with no TransactionScope; it checks the "Alterar" permission first.
    ''' </summary>
    Public Sub Alterar(ByRef ChequeReapresentado As ChequeReapresentadoBO)

        Try

            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            ChequeReapresentado.DefinirBDados(Me.BDados)
            ' The object is rebound to this connection before updating, the same way as in the
            ' other write methods.
            ChequeReapresentado._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

#Region " Excluir "

    ''' <summary>
    ''' Deletes every object in the list inside one new transaction, so either all of them are
    ''' removed or none are.
    ''' </summary>
    Public Sub Excluir(ByRef ChequeReapresentadoBO As List(Of ChequeReapresentadoBO), Optional ByVal IcSincronizando As Boolean = False)

        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            Me.BDados.FecharConexao()

            ' The permission check ran outside the scope; the connection is reopened inside it so
            ' every deletion shares the transaction.
            Using _scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each _ChequeReapresentado As ChequeReapresentadoBO In ChequeReapresentadoBO
                    _ChequeReapresentado.DefinirBDados(Me.BDados)
                    ' Unlike the batch Salvar, every item is deleted, with no filtering on
                    ' FoiAtualizado.
                    _ChequeReapresentado._excluir()
                Next
                _scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-object form of Excluir, using the same close, reopen-in-scope sequence.
    ''' </summary>
    Public Sub Excluir(ByRef ChequeReapresentadoBO As ChequeReapresentadoBO, Optional ByVal IcSincronizando As Boolean = False)

        Try

            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            Me.BDados.FecharConexao()
            Using _scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ChequeReapresentadoBO.DefinirBDados(Me.BDados)
                ChequeReapresentadoBO._excluir()
                _scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Verifica se o usuário logado tem permissão para acessar o método
    ''' </summary>
    ''' <param name="dsMetodo">Descrição do método</param>
    ''' <returns>retorna TRUE se o usuário possuir permissão</returns>
    ''' <remarks></remarks>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        ' Starts False, but every branch that returns sets it to True, so callers' "no permission"
        ' throws come only from the Case Else exception below.
        Dim pbIcAcessoPermitido As Boolean = False
        ' Resolves the user through Contexto on every call. This is why each public method opens
        ' BDados before calling this check.
        Dim _usuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        ' The result depends only on dsMetodo, matched on the exact strings listed. "Consultar",
        ' "Incluir", "Alterar", "Excluir" and "Impremir" return True.
        Select Case dsMetodo
            Case "Consultar"
                pbIcAcessoPermitido = True
            Case "Incluir"
                pbIcAcessoPermitido = True
            Case "Alterar"
                pbIcAcessoPermitido = True
            Case "Excluir"
                pbIcAcessoPermitido = True
            Case "Impremir"
                pbIcAcessoPermitido = True
            Case Else
                ' Any other name throws, rather than returning False.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return pbIcAcessoPermitido

    End Function

#End Region


    ''' <summary>
    ''' Writes a cheque record together with its debit entry and its deposit entry in one new
    ''' transaction, and then links both entries back to the record.
    ''' </summary>
    Public Sub SalvarChequeReapresentado(ByRef ChequeReapresentadoBO As ChequeReapresentadoBO)

        Try

            ' The permission is checked as "Incluir", even when the record and its entries already
            ' exist and will be updated.
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            Me.BDados.FecharConexao()
            ' All five writes below share this scope. If any one throws, Complete is never reached
            ' and all of them roll back.
            Using _scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                Dim NoLanCcBancariaDebito As Integer
                Dim NoLanCcBancariaDeposito As Integer
                Dim CdDevolucao As Integer

                ' Builds the debit entry. Because this object is reused in the relinking step at
                ' the end, fields set here still apply when it is updated a second time.
                Dim _lancamentoContaBO_Debito As New LanCcBancariaBO(Me.BDados)
                With _lancamentoContaBO_Debito
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    ' The cheque's stored debit entry number decides insert or update. A value of
                    ' 0 means no entry exists yet.
                    .NoLanCcBancaria = ChequeReapresentadoBO.NoLanCcBancariaDebito
                    .CdBanco = ChequeReapresentadoBO.CdBanco
                    .CdAgencia = ChequeReapresentadoBO.CdAgencia
                    .CdConta = ChequeReapresentadoBO.CdConta
                    ' The debit entry always uses type code 49 and the deposit entry type code 99,
                    ' both created unreconciled.
                    .CdTipoLanCCBancaria = 49
                    .IcConciliado = False
                    .DtLanPrevisto = DateTime.Parse(ChequeReapresentadoBO.DtDebito)
                    ' The debit is the cheque value negated and the deposit is the same value
                    ' positive. For example, VlCheque = 150.00 gives entries of -150.00 and
                    ' +150.00, so the two cancel out.
                    .VlLancamento = ChequeReapresentadoBO.VlCheque * -1
                    .DsHistorico = "CHEQUE DEVOLVIDO - " + Trim(ChequeReapresentadoBO.DsHistorico)
                    ' Whichever method runs, its integer result is taken as the entry number that
                    ' gets stored on the cheque.
                    If .NoLanCcBancaria > 0 Then
                        NoLanCcBancariaDebito = ._alterar()
                    Else
                        NoLanCcBancariaDebito = ._incluir()
                    End If
                End With

                ' The deposit entry mirrors the debit entry, taking its date from DtDeposito and
                ' its history prefix from "REAPRESENTACAO CHEQUE - ".
                Dim _lancamentoContaBO_Deposito As New LanCcBancariaBO(Me.BDados)
                With _lancamentoContaBO_Deposito
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .NoLanCcBancaria = ChequeReapresentadoBO.NoLanCcBancariaDeposito
                    .CdBanco = ChequeReapresentadoBO.CdBanco
                    .CdAgencia = ChequeReapresentadoBO.CdAgencia
                    .CdConta = ChequeReapresentadoBO.CdConta
                    .CdTipoLanCCBancaria = 99
                    .IcConciliado = False
                    .DtLanPrevisto = DateTime.Parse(ChequeReapresentadoBO.DtDeposito)
                    .VlLancamento = ChequeReapresentadoBO.VlCheque
                    .DsHistorico = "REAPRESENTACAO CHEQUE - " + Trim(ChequeReapresentadoBO.DsHistorico)
                    If .NoLanCcBancaria > 0 Then
                        NoLanCcBancariaDeposito = ._alterar()
                    Else
                        NoLanCcBancariaDeposito = ._incluir()
                    End If
                End With

                ' The cheque can only be written after both entries, because it stores their
                ' numbers.
                With ChequeReapresentadoBO
                    .NoLanCcBancariaDebito = NoLanCcBancariaDebito
                    .NoLanCcBancariaDeposito = NoLanCcBancariaDeposito
                    ' An existing record (CdDevolucao > 0) keeps its code and is updated;
                    ' otherwise the code comes back from _incluir. For example, a new cheque whose
                    ' two entries receive numbers 1001 and 1002 is inserted with those numbers,
                    ' and if it gets code 37 that code is used in the next step.
                    If .CdDevolucao > 0 Then
                        CdDevolucao = .CdDevolucao
                        ._alterar()
                    Else
                        CdDevolucao = ._incluir()
                    End If

                End With

                ' The entries are updated again only now, because the cheque code they point to
                ' exists only after the record write. With the example above, both entries get
                ' IdLancamento = 37.
                With _lancamentoContaBO_Debito
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .NoLanCcBancaria = NoLanCcBancariaDebito
                    ' IdLancamento carries the cheque code, linking each entry back to its cheque
                    ' record.
                    .IdLancamento = CdDevolucao
                    ._alterar()
                End With

                With _lancamentoContaBO_Deposito
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .NoLanCcBancaria = NoLanCcBancariaDeposito
                    .IdLancamento = CdDevolucao
                    ._alterar()
                End With


                ' The scope commits only after both entries have been linked to the record.
                _scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes a cheque record together with its debit entry and its deposit entry inside one new
    ''' transaction.
    ''' </summary>
    Public Sub ExcluirChequeReapresentado(ByRef ChequeReapresentadoBO As ChequeReapresentadoBO)

        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Excluir")

            Me.BDados.FecharConexao()

            ' If any of the three deletions fails, the scope is not completed and the record and
            ' both entries roll back together.
            Using _scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                ' The record is loaded through its own _consultar before deletion. The entry
                ' numbers used below are then read from this same in-memory object.
                With ChequeReapresentadoBO
                    ._consultar()
                    ._excluir()
                End With

                ' Each entry gets a new LanCcBancariaBO, identified only by the user and entry
                ' number, and is loaded before it is deleted.
                Dim lancamentoContaBO As New LanCcBancariaBO(Me.BDados)
                With lancamentoContaBO
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    ' The debit entry number comes from the cheque object, even though its record
                    ' has already been deleted in this transaction.
                    .NoLanCcBancaria = ChequeReapresentadoBO.NoLanCcBancariaDebito
                    ._consultar()
                    ._excluir()
                End With

                ' A second, separate object is used for the deposit entry, so nothing loaded for
                ' the debit entry carries over to it.
                lancamentoContaBO = New LanCcBancariaBO(Me.BDados)
                With lancamentoContaBO
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .NoLanCcBancaria = ChequeReapresentadoBO.NoLanCcBancariaDeposito
                    ._consultar()
                    ._excluir()
                End With

                ' The scope commits only when the record and both of its entries have been
                ' deleted.
                _scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub


End Class
