' Reads and writes cheque-redemption records (ResgateDeCheque) for one system module, using a
' single BancoDeDados and user data fixed at construction. Reads get a reader from the DAL built
' by FabricaDeDados and map each row into a ResgateDeChequeBO that carries the same BancoDeDados.
' Writes hand that gateway to the BO and call the BO's own _salvar, _incluir, _alterar or
' _excluir. Public methods open the connection, pass _acessoPermitido, do the work and close the
' connection in Finally. The Friend _consultar and _obter skip opening and closing, so a caller
' that already has the connection open can use them. Batch and single save and delete close the
' connection after the permission check and reopen it inside a new TransactionScope.
Imports System.Data.Common
Imports System.Transactions

Public Class ResgateDeChequeBP
    ''' <summary>
    ''' Database gateway used by every method and handed to every BO created or saved here. If the
    ''' public constructor receives a module not listed in its Select Case, no branch runs and this
    ''' field stays Nothing.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User data passed to Contexto._obterUsuario on every permission check; it is set once and
    ''' never replaced.
    ''' </summary>
    Private _usuarioVO As Valor.Comum.UsuarioVO

#Region "Construtores"
    ''' <summary>
    ''' Always throws, so an instance can only be built by naming a system module or by passing an
    ''' existing BancoDeDados.
    ''' </summary>
    Public Sub New()

        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ResgateDeChequeBP sem informar o módulo do Sistema")

    End Sub
    ''' <summary>
    ''' Each listed module builds a BancoDeDados for that same module with an empty second argument.
    ''' The parameters are ByRef but are never reassigned, so the caller's variables are unchanged.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Valor.Comum.UsuarioVO)

        ' There is no Case Else, so an unlisted module leaves _BDados unset while _usuarioVO is
        ' still stored.
        Select Case NoModuloSistema
            Case Valor.Comum.Enumerador.ModuloSistema.Valor_NotaFiscal
                _BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.Valor_NotaFiscal, "")
            Case Valor.Comum.Enumerador.ModuloSistema.Valor_Financeiro_ContasAPagar
                _BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.Valor_Financeiro_ContasAPagar, "")
            Case Valor.Comum.Enumerador.ModuloSistema.Valor_Financeiro_Reconciliacao
                _BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.Valor_Financeiro_Reconciliacao, "")
            Case Valor.Comum.Enumerador.ModuloSistema.Valor_Gerencial
                _BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.Valor_Gerencial, "")
            Case Valor.Comum.Enumerador.ModuloSistema.Valor_Patrimonial
                _BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.Valor_Patrimonial, "")
            Case Valor.Comum.Enumerador.ModuloSistema.Valor_Fiscal
                _BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.Valor_Fiscal, "")
            Case Valor.Comum.Enumerador.ModuloSistema.Valor_GerenciadorDeCobranca_CobrancaAntiga
                _BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.Valor_GerenciadorDeCobranca_CobrancaAntiga, "")
            Case Valor.Comum.Enumerador.ModuloSistema.Valor_GerenciadorDeCobranca_Projetos
                _BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.Valor_GerenciadorDeCobranca_Projetos, "")
            Case Valor.Comum.Enumerador.ModuloSistema.Valor_BandejaOFX
                _BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.Valor_BandejaOFX, "")
            Case Valor.Comum.Enumerador.ModuloSistema.Valor_NotaFiscal_NFS
                _BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.Valor_NotaFiscal_NFS, "")
            Case Valor.Comum.Enumerador.ModuloSistema.Valor_Contabilidade
                _BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.Valor_Contabilidade, "")

        End Select
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Shares a BancoDeDados the caller already owns, so other classes in the assembly can use the
    ''' Friend _consultar and _obter on their own open connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Valor.Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Propriedades"
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO() As Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region

#Region "Eventos"
    Public Event AndamentoResgateDeCheque(ByVal DsAndamento As String)
#End Region

#Region "Consultar"
    ''' <summary>
    ''' Every filter defaults to an empty value (0, Nothing, 0D, "") and is passed unchanged to the
    ''' DAL, which decides how each is applied. Returns an empty list when no row matches.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, _
                    Optional ByVal CdResgateDeCheque As Integer = 0, _
                    Optional ByVal DtResgateCheque As Date = Nothing, Optional ByVal VlRecebimento As Decimal = 0D, Optional ByVal NmPessoa As String = "") As List(Of ResgateDeChequeBO)

        Dim iResgateDeChequeDAL As IResgateDeChequeDAL = FabricaDeDados.FabricarResgateDeChequeDAL

        ' Starts as Nothing so the Finally block can tell whether the DAL ever returned a reader.
        Dim dr As DbDataReader = Nothing

        Dim ResgateDeCheques As New List(Of ResgateDeChequeBO)
        Try
            ' The connection must be open before the permission check, because _acessoPermitido
            ' loads the user through BDados.
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader works over the connection opened above, so it must be read fully before
            ' Finally closes that connection.
            dr = iResgateDeChequeDAL._consultar(Me.BDados, _
                                    CdPessoaUsuaria, _
                                    CdResgateDeCheque, _
                                    DtResgateCheque, VlRecebimento, NmPessoa)

            ' Each column is tested against DBNull before it is assigned. Nm_Pessoa, Cd_CMC7Rec
            ' and Cd_CgcCpf fall back to String.Empty, and the other columns fall back to Nothing,
            ' the default of their property's type. For example, a row with NULL Nm_Pessoa and
            ' NULL Vl_Recebimento yields NmPessoa "" and VlRecebimento Nothing.
            Do While dr.Read
                ' Each BO gets this BDados, so it can later persist itself through the same
                ' gateway.
                Dim ResgateDeCheque As New ResgateDeChequeBO(Me.BDados)
                With ResgateDeCheque
                    If Not dr("Cd_Cliente") Is DBNull.Value Then
                        .CdCliente = dr("Cd_Cliente")
                    Else
                        .CdCliente = Nothing
                    End If

                    If Not dr("Cd_ContaAReceber") Is DBNull.Value Then
                        .CdContaAReceber = dr("Cd_ContaAReceber")
                    Else
                        .CdContaAReceber = Nothing
                    End If

                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not dr("Cd_ResgateDeCheque") Is DBNull.Value Then
                        .CdResgateDeCheque = dr("Cd_ResgateDeCheque")
                    Else
                        .CdResgateDeCheque = Nothing
                    End If

                    If Not dr("Dt_ResgateCheque") Is DBNull.Value Then
                        .DtResgateCheque = dr("Dt_ResgateCheque")
                    Else
                        .DtResgateCheque = Nothing
                    End If

                    If Not dr("No_Recebimento") Is DBNull.Value Then
                        .NoRecebimento = dr("No_Recebimento")
                    Else
                        .NoRecebimento = Nothing
                    End If

                    If Not dr("Vl_Recebimento") Is DBNull.Value Then
                        .VlRecebimento = dr("Vl_Recebimento")
                    Else
                        .VlRecebimento = Nothing
                    End If

                    If Not dr("Nm_Pessoa") Is DBNull.Value Then
                        .NmPessoa = dr("Nm_Pessoa")
                    Else
                        .NmPessoa = String.Empty
                    End If

                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not dr("Cd_CMC7Rec") Is DBNull.Value Then
                        .CdCMC7Rec = dr("Cd_CMC7Rec")
                    Else
                        .CdCMC7Rec = String.Empty
                    End If

                    If Not dr("Dt_Recebimento") Is DBNull.Value Then
                        .DtRecebimento = dr("Dt_Recebimento")
                    Else
                        .DtRecebimento = Nothing
                    End If

                    If Not dr("Cd_CgcCpf") Is DBNull.Value Then
                        .CdCgcCpf = dr("Cd_CgcCpf")
                    Else
                        .CdCgcCpf = String.Empty
                    End If

                    If Not dr("Cd_CarCob") Is DBNull.Value Then
                        .CdCarCob = dr("Cd_CarCob")
                    Else
                        .CdCarCob = Nothing
                    End If

                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If


                End With
                ResgateDeCheques.Add(ResgateDeCheque)
            Loop

        Catch ex As Exception
            ' Rethrows the caught exception, so the Finally cleanup still runs before it leaves
            ' the method.
            Throw ex
        Finally
            ' Runs on both success and failure, so the connection opened at the start is closed on
            ' every path that reaches the Try.
            Me.BDados.FecharConexao()
            ' The reader is closed only if the DAL call got far enough to return one.
            If Not dr Is Nothing Then
                dr.Close()

            End If
        End Try

        Return ResgateDeCheques

    End Function
    ''' <summary>
    ''' Fetches at most one record by user code and/or redemption code, and returns Nothing when no
    ''' row comes back.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdResgateDeCheque As Integer) As ResgateDeChequeBO

        ' With Integer operands, "= Nothing" means zero, so the guard throws only when both codes
        ' are 0. For example, Obter(0, 15) passes and Obter(0, 0) throws before any connection is
        ' opened.
        If CdPessoaUsuaria = Nothing And CdResgateDeCheque = Nothing Then
            Throw New Exception("Erro na consulta da ResgateDeCheque, não foi informado o código para pesquisa")
        End If

        Dim iResgateDeChequeDAL As IResgateDeChequeDAL = FabricaDeDados.FabricarResgateDeChequeDAL

        ' Not initialized explicitly, but a VB reference local starts as Nothing, so the Finally
        ' check still works if the permission check throws first.
        Dim dr As DbDataReader
        Dim ResgateDeCheque As ResgateDeChequeBO = Nothing
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = iResgateDeChequeDAL._obter(Me.BDados, CdPessoaUsuaria, CdResgateDeCheque)

            ' Only the first row is mapped; any further rows the DAL returns are ignored.
            If dr.Read Then
                ResgateDeCheque = New ResgateDeChequeBO(Me.BDados)
                With ResgateDeCheque
                    If Not dr("Cd_Cliente") Is DBNull.Value Then
                        .CdCliente = dr("Cd_Cliente")
                    Else
                        .CdCliente = Nothing
                    End If

                    If Not dr("Cd_ContaAReceber") Is DBNull.Value Then
                        .CdContaAReceber = dr("Cd_ContaAReceber")
                    Else
                        .CdContaAReceber = Nothing
                    End If

                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not dr("Cd_ResgateDeCheque") Is DBNull.Value Then
                        .CdResgateDeCheque = dr("Cd_ResgateDeCheque")
                    Else
                        .CdResgateDeCheque = Nothing
                    End If

                    If Not dr("Dt_ResgateCheque") Is DBNull.Value Then
                        .DtResgateCheque = dr("Dt_ResgateCheque")
                    Else
                        .DtResgateCheque = Nothing
                    End If

                    If Not dr("No_Recebimento") Is DBNull.Value Then
                        .NoRecebimento = dr("No_Recebimento")
                    Else
                        .NoRecebimento = Nothing
                    End If

                    If Not dr("Vl_Recebimento") Is DBNull.Value Then
                        .VlRecebimento = dr("Vl_Recebimento")
                    Else
                        .VlRecebimento = Nothing
                    End If

                    If Not dr("Nm_Pessoa") Is DBNull.Value Then
                        .NmPessoa = dr("Nm_Pessoa")
                    Else
                        .NmPessoa = String.Empty
                    End If

                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not dr("Cd_CMC7Rec") Is DBNull.Value Then
                        .CdCMC7Rec = dr("Cd_CMC7Rec")
                    Else
                        .CdCMC7Rec = String.Empty
                    End If

                    If Not dr("Dt_Recebimento") Is DBNull.Value Then
                        .DtRecebimento = dr("Dt_Recebimento")
                    Else
                        .DtRecebimento = Nothing
                    End If

                    If Not dr("Cd_CgcCpf") Is DBNull.Value Then
                        .CdCgcCpf = dr("Cd_CgcCpf")
                    Else
                        .CdCgcCpf = String.Empty
                    End If

                    If Not dr("Cd_CarCob") Is DBNull.Value Then
                        .CdCarCob = dr("Cd_CarCob")
                    Else
                        .CdCarCob = Nothing
                    End If

                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If


                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
        Return ResgateDeCheque
    End Function
    ''' <summary>
    ''' Same query and mapping as Consultar, but the connection is neither opened nor closed here.
    ''' The caller must already have BDados open, for example inside its own transaction.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, _
                            Optional ByVal CdResgateDeCheque As Integer = 0, _
                            Optional ByVal DtResgateCheque As Date = Nothing, Optional ByVal VlRecebimento As Decimal = 0D, Optional ByVal NmPessoa As String = "") As List(Of ResgateDeChequeBO)


        Dim iResgateDeChequeDAL As IResgateDeChequeDAL = FabricaDeDados.FabricarResgateDeChequeDAL

        Dim dr As DbDataReader = Nothing

        Dim ResgateDeCheques As New List(Of ResgateDeChequeBO)
        Try
            ' The permission check still loads the user through BDados, which is another reason
            ' the connection must already be open.
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = iResgateDeChequeDAL._consultar(Me.BDados, _
                                    CdPessoaUsuaria, _
                                    CdResgateDeCheque, DtResgateCheque, VlRecebimento, NmPessoa)

            Do While dr.Read
                Dim ResgateDeCheque As New ResgateDeChequeBO(Me.BDados)
                With ResgateDeCheque
                    If Not dr("Cd_Cliente") Is DBNull.Value Then
                        .CdCliente = dr("Cd_Cliente")
                    Else
                        .CdCliente = Nothing
                    End If

                    If Not dr("Cd_ContaAReceber") Is DBNull.Value Then
                        .CdContaAReceber = dr("Cd_ContaAReceber")
                    Else
                        .CdContaAReceber = Nothing
                    End If

                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not dr("Cd_ResgateDeCheque") Is DBNull.Value Then
                        .CdResgateDeCheque = dr("Cd_ResgateDeCheque")
                    Else
                        .CdResgateDeCheque = Nothing
                    End If

                    If Not dr("Dt_ResgateCheque") Is DBNull.Value Then
                        .DtResgateCheque = dr("Dt_ResgateCheque")
                    Else
                        .DtResgateCheque = Nothing
                    End If

                    If Not dr("No_Recebimento") Is DBNull.Value Then
                        .NoRecebimento = dr("No_Recebimento")
                    Else
                        .NoRecebimento = Nothing
                    End If

                    If Not dr("Vl_Recebimento") Is DBNull.Value Then
                        .VlRecebimento = dr("Vl_Recebimento")
                    Else
                        .VlRecebimento = Nothing
                    End If

                    If Not dr("Nm_Pessoa") Is DBNull.Value Then
                        .NmPessoa = dr("Nm_Pessoa")
                    Else
                        .NmPessoa = String.Empty
                    End If

                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not dr("Cd_CMC7Rec") Is DBNull.Value Then
                        .CdCMC7Rec = dr("Cd_CMC7Rec")
                    Else
                        .CdCMC7Rec = String.Empty
                    End If

                    If Not dr("Dt_Recebimento") Is DBNull.Value Then
                        .DtRecebimento = dr("Dt_Recebimento")
                    Else
                        .DtRecebimento = Nothing
                    End If

                    If Not dr("Cd_CgcCpf") Is DBNull.Value Then
                        .CdCgcCpf = dr("Cd_CgcCpf")
                    Else
                        .CdCgcCpf = String.Empty
                    End If

                    If Not dr("Cd_CarCob") Is DBNull.Value Then
                        .CdCarCob = dr("Cd_CarCob")
                    Else
                        .CdCarCob = Nothing
                    End If

                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If


                End With
                ResgateDeCheques.Add(ResgateDeCheque)
            Loop


        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection is left as the caller had it.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
        Return ResgateDeCheques
    End Function
    ''' <summary>
    ''' Same lookup and zero-code guard as Obter, without opening or closing the connection. The
    ''' caller owns the connection state.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdResgateDeCheque As Integer) As ResgateDeChequeBO

        ' Both codes at 0 throw before the DAL is called. At least one nonzero code is required.
        If CdPessoaUsuaria = Nothing And CdResgateDeCheque = Nothing Then
            Throw New Exception("Erro na consulta da ResgateDeCheque, não foi informado o código para pesquisa")
        End If

        Dim iResgateDeChequeDAL As IResgateDeChequeDAL = FabricaDeDados.FabricarResgateDeChequeDAL

        Dim dr As DbDataReader
        Dim ResgateDeCheque As ResgateDeChequeBO = Nothing

        Try
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = iResgateDeChequeDAL._obter(Me.BDados, CdPessoaUsuaria, CdResgateDeCheque)

            ' Only the first row is mapped. The result stays Nothing when the reader is empty.
            If dr.Read Then
                ResgateDeCheque = New ResgateDeChequeBO(Me.BDados)
                With ResgateDeCheque
                    If Not dr("Cd_Cliente") Is DBNull.Value Then
                        .CdCliente = dr("Cd_Cliente")
                    Else
                        .CdCliente = Nothing
                    End If

                    If Not dr("Cd_ContaAReceber") Is DBNull.Value Then
                        .CdContaAReceber = dr("Cd_ContaAReceber")
                    Else
                        .CdContaAReceber = Nothing
                    End If

                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not dr("Cd_ResgateDeCheque") Is DBNull.Value Then
                        .CdResgateDeCheque = dr("Cd_ResgateDeCheque")
                    Else
                        .CdResgateDeCheque = Nothing
                    End If

                    If Not dr("Dt_ResgateCheque") Is DBNull.Value Then
                        .DtResgateCheque = dr("Dt_ResgateCheque")
                    Else
                        .DtResgateCheque = Nothing
                    End If

                    If Not dr("No_Recebimento") Is DBNull.Value Then
                        .NoRecebimento = dr("No_Recebimento")
                    Else
                        .NoRecebimento = Nothing
                    End If

                    If Not dr("Vl_Recebimento") Is DBNull.Value Then
                        .VlRecebimento = dr("Vl_Recebimento")
                    Else
                        .VlRecebimento = Nothing
                    End If

                    If Not dr("Nm_Pessoa") Is DBNull.Value Then
                        .NmPessoa = dr("Nm_Pessoa")
                    Else
                        .NmPessoa = String.Empty
                    End If

                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not dr("Cd_CMC7Rec") Is DBNull.Value Then
                        .CdCMC7Rec = dr("Cd_CMC7Rec")
                    Else
                        .CdCMC7Rec = String.Empty
                    End If

                    If Not dr("Dt_Recebimento") Is DBNull.Value Then
                        .DtRecebimento = dr("Dt_Recebimento")
                    Else
                        .DtRecebimento = Nothing
                    End If

                    If Not dr("Cd_CgcCpf") Is DBNull.Value Then
                        .CdCgcCpf = dr("Cd_CgcCpf")
                    Else
                        .CdCgcCpf = String.Empty
                    End If

                    If Not dr("Cd_CarCob") Is DBNull.Value Then
                        .CdCarCob = dr("Cd_CarCob")
                    Else
                        .CdCarCob = Nothing
                    End If

                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If


                End With
            End If


        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
        Return ResgateDeCheque
    End Function
#End Region

#Region "Salvar"
    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is True, all inside one new transaction. An empty
    ''' list, or one with no changed items, completes the scope without writing anything.
    ''' </summary>
    Public Sub Salvar(ByRef ResgateDeChequeBO As List(Of ResgateDeChequeBO))

        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection is closed here so that it is reopened inside the TransactionScope
            ' below, while that transaction is ambient.
            Me.BDados.FecharConexao()

            ' RequiresNew starts a separate transaction even when the caller already has one, so
            ' these saves commit or roll back on their own.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                For Each ResgateDeCheque As ResgateDeChequeBO In ResgateDeChequeBO
                    ' Unchanged items are skipped entirely and never receive the gateway.
                    If ResgateDeCheque.FoiAtualizado Then
                        ' The gateway must be set before _salvar, so the BO writes through the
                        ' connection opened inside this scope.
                        ResgateDeCheque.DefinirBDados(Me.BDados)
                        ResgateDeCheque._salvar()
                    End If
                Next

                ' Complete only marks the scope as successful; the commit happens at End Using. If
                ' _salvar throws on, say, the third item, Complete is never reached and the first
                ' two saves are rolled back as well.
                ts.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection reopened inside the scope; this runs after the Using block has
            ' already disposed the transaction.
            Me.BDados.FecharConexao()
        End Try

    End Sub
    ''' <summary>
    ''' Unlike the list overload, this always calls _salvar without checking FoiAtualizado, inside
    ''' its own new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef ResgateDeChequeBO As ResgateDeChequeBO)

        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()

            ' The same close-then-reopen order as the list overload, so the single save runs under
            ' this scope and rolls back if it throws before Complete.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                ResgateDeChequeBO.DefinirBDados(Me.BDados)
                ResgateDeChequeBO._salvar()

                ts.Complete()

            End Using

        Catch ex As Exception
            Throw ex

        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub
#End Region

#Region "Novo"
    ''' <summary>
    ''' The connection is opened only for the permission check. The new BO carries BDados, but
    ''' Finally closes the connection before the caller receives it.
    ''' </summary>
    Public Function Novo() As ResgateDeChequeBO

        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Returning from inside Try still runs Finally, so the connection is closed after the
            ' BO is built.
            Return New ResgateDeChequeBO(Me.BDados)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function
#End Region

#Region "Incluir"
    ' Função retorna a chave do objeto que foi incluido.
    Public Function Incluir(ByRef ResgateDeCheque As ResgateDeChequeBO) As Integer

        ' No TransactionScope is used here, so _incluir runs on the plain open connection and its
        ' result is returned before Finally closes it.
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ResgateDeCheque.DefinirBDados(Me.BDados)

            Return ResgateDeCheque._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function
#End Region

#Region "Alterar"
    ''' <summary>
    ''' Same pattern as Incluir but calls _alterar: there is no transaction, and the BO writes
    ''' through this gateway while the connection is open.
    ''' </summary>
    Public Sub Alterar(ByRef ResgateDeCheque As ResgateDeChequeBO)

        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ResgateDeCheque.DefinirBDados(Me.BDados)

            ResgateDeCheque._alterar()

        Catch ex As Exception
            Throw ex

        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region "Excluir"
    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, all inside one new
    ''' transaction. Either every delete commits or, if any _excluir throws, none do.
    ''' </summary>
    Public Sub Excluir(ByRef ResgateDeChequeBO As List(Of ResgateDeChequeBO), Optional ByVal IcSincronizando As Boolean = False)

        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Closed before the scope so the reopen below happens while the new transaction is
            ' ambient.
            Me.BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                For Each ResgateDeCheque As ResgateDeChequeBO In ResgateDeChequeBO
                    ' Each BO is rebound to this gateway before deleting, so all deletes share the
                    ' connection opened inside the scope.
                    ResgateDeCheque.DefinirBDados(Me.BDados)
                    ResgateDeCheque._excluir()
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
    ''' Single-item delete with the same permission check, close-then-reopen order and RequiresNew
    ''' transaction as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef ResgateDeChequeBO As ResgateDeChequeBO, Optional ByVal IcSincronizando As Boolean = False)

        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                ResgateDeChequeBO.DefinirBDados(Me.BDados)
                ResgateDeChequeBO._excluir()

                ' If _excluir throws, this is skipped and disposing the scope rolls the delete
                ' back.
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex

        Finally
            Me.BDados.FecharConexao()

        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Returns whether the named operation may run. The return value depends only on dsMetodo: each
    ''' of the five listed names yields True, and any other string throws ErroGenericoException
    ''' instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim retorno As Boolean = False

        ' Loads the user through BDados, which is why every public caller opens the connection
        ' before calling this method. Any exception raised while loading propagates to the caller.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                retorno = True
            Case "Incluir"
                retorno = True
            Case "Alterar"
                retorno = True
            Case "Excluir"
                retorno = True
            ' Matches the literal "Impremir" exactly; a caller passing a differently spelled name
            ' falls into Case Else.
            Case "Impremir"
                retorno = True
            Case Else
                ' The message joins the given name with the support hint. For example, "Imprimir"
                ' produces a message naming "Imprimir procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return retorno

    End Function

End Class
