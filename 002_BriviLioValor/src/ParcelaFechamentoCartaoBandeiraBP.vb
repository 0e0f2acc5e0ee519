' Acts as the business-layer gateway for card-closing installment records grouped by card brand.
' It reads rows through a DAL obtained from FabricaDeDados and maps each DbDataReader row into a
' ParcelaFechamentoCartaoBandeiraBO, and it passes inserts, updates, saves and deletes to the BO's
' own Friend methods after binding each BO to this class's BancoDeDados. Each instance holds one
' BancoDeDados (_BDados), chosen at construction, and a UsuarioVO used for the permission check.
' Public methods open the connection, run _acessoPermitido, do the work and close the connection
' in Finally. The Friend methods prefixed with an underscore neither open nor close, so the caller
' must already hold an open connection.
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Imports System.Transactions

Public Class ParcelaFechamentoCartaoBandeiraBP
    ''' <summary>
    ''' Database access object shared by every query and write of this instance and handed to each
    ''' BO it creates or saves; only the constructors assign it.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Caller identity, passed to Contexto._obterUsuario on each permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' Blocks construction without a module: it always throws ContrutorBPSemModuloException, so an
    ''' instance can only come from an overload that supplies a module or a BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ParcelaFechamentoCartaoBandeiraBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the given module, always with an empty second argument.
    ''' NoDefinido, and any module value not listed, leaves _BDados as Nothing, while the user is
    ''' stored in every case. Neither ByRef argument is written back.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.BriviLio : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.BriviLio, "")
            Case Enumerador.ModuloSistema.Valor : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Valor, "")
            Case Enumerador.ModuloSistema.BackupOnline : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.BackupOnline, "")
            Case Enumerador.ModuloSistema.ValorKids : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorKids, "")
            Case Enumerador.ModuloSistema.Boleto : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Boleto, "")
            Case Enumerador.ModuloSistema.PontoEletronico : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.PontoEletronico, "")
            Case Enumerador.ModuloSistema.VestNfe : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.VestNfe, "")
            Case Enumerador.ModuloSistema.VestNfse_tm : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.VestNfse_tm, "")
            Case Enumerador.ModuloSistema.VestNFCe : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.VestNFCe, "")
            Case Enumerador.ModuloSistema.ValorWeb : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorWeb, "")
            Case Enumerador.ModuloSistema.VestMDFe : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.VestMDFe, "")
            Case Enumerador.ModuloSistema.NoDefinido
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Friend overload that reuses an existing BancoDeDados instead of creating one, so this object
    ''' works on the same connection as the code that creates it, including any transaction opened
    ''' on that connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub


    ''' <summary>
    ''' Exposes the BancoDeDados that the Friend methods and every BO built here also use.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    ''' <summary>
    ''' Read by _acessoPermitido to look up the current user.
    ''' </summary>
    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Lists the records that match the optional filters. A zero or Nothing argument is forwarded
    ''' unchanged to the DAL, which decides how each filter applies. Each row is mapped to a new BO,
    ''' so a query with no rows returns an empty list, never Nothing.
    ''' </summary>
    Public Overloads Function Consultar(Optional ByVal CdBandeiraCartao As Int32 = 0, Optional ByVal CdFechamentoCartao As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdSeqDespesa As Int32 = 0, Optional ByVal DtCreditoBancoInicial As Date = Nothing, Optional ByVal DtCreditoBancoFinal As Date = Nothing, Optional ByVal NoItemDespesa As Integer = 0, Optional ByVal NoLanCcBancaria As Integer = 0, Optional ByVal NoParcela As Integer = 0) As List(Of ParcelaFechamentoCartaoBandeiraBO)
        Dim _ParcelaFechamentoCartaoBandeiraDAL As IParcelaFechamentoCartaoBandeiraDAL = FabricaDeDados.FabricarParcelaFechamentoCartaoBandeiraDAL()
        Dim dr As DbDataReader = Nothing
        Dim oParcelaFechamentoCartaoBandeiraBO As List(Of ParcelaFechamentoCartaoBandeiraBO) = New List(Of ParcelaFechamentoCartaoBandeiraBO)
        Try
            BDados.AbrirConexao()
            ' Runs after AbrirConexao. If it throws, Finally still closes the connection, and dr
            ' is still Nothing at that point.
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The DAL receives BDados, so the query runs on the connection just opened. The
            ' filters are forwarded in the same order as this method's parameters.
            dr = _ParcelaFechamentoCartaoBandeiraDAL._consultar(BDados, CdBandeiraCartao, CdFechamentoCartao, CdPessoaUsuaria, CdSeqDespesa, DtCreditoBancoInicial, DtCreditoBancoFinal, NoItemDespesa, NoLanCcBancaria, NoParcela)

            Do While dr.Read
                Dim item As New ParcelaFechamentoCartaoBandeiraBO(BDados)
                With item
                    ' A column is copied only when it is not DBNull. A NULL becomes 0 for numeric
                    ' fields, Nothing for Dt_CreditoBanco and String.Empty for Nm_BandeiraCartao,
                    ' so callers never see DBNull. For example, a row with Vl_Venda NULL and
                    ' No_Parcela 3 yields VlVenda = 0 and NoParcela = 3.
                    If (dr("Cd_BandeiraCartao") Is DBNull.Value) = False Then .CdBandeiraCartao = dr("Cd_BandeiraCartao") Else .CdBandeiraCartao = 0
                    If (dr("Cd_FechamentoCartao") Is DBNull.Value) = False Then .CdFechamentoCartao = dr("Cd_FechamentoCartao") Else .CdFechamentoCartao = 0
                    If (dr("Cd_PessoaUsuaria") Is DBNull.Value) = False Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If (dr("Cd_SeqDespesa") Is DBNull.Value) = False Then .CdSeqDespesa = dr("Cd_SeqDespesa") Else .CdSeqDespesa = 0
                    If (dr("Dt_CreditoBanco") Is DBNull.Value) = False Then .DtCreditoBanco = dr("Dt_CreditoBanco") Else .DtCreditoBanco = Nothing
                    If (dr("Ic_Sincronizado") Is DBNull.Value) = False Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = 0
                    If (dr("No_ItemDespesa") Is DBNull.Value) = False Then .NoItemDespesa = dr("No_ItemDespesa") Else .NoItemDespesa = 0
                    If (dr("No_LanCcBancaria") Is DBNull.Value) = False Then .NoLanCcBancaria = dr("No_LanCcBancaria") Else .NoLanCcBancaria = 0
                    If (dr("No_Parcela") Is DBNull.Value) = False Then .NoParcela = dr("No_Parcela") Else .NoParcela = 0
                    If (dr("Vl_Venda") Is DBNull.Value) = False Then .VlVenda = dr("Vl_Venda") Else .VlVenda = 0
                    If (dr("Cd_RecebivelCartao") Is DBNull.Value) = False Then .CdRecebivelCartao = dr("Cd_RecebivelCartao") Else .CdRecebivelCartao = 0
                    If (dr("Cd_BaixaRecebivelCartao") Is DBNull.Value) = False Then .CdBaixaRecebivelCartao = dr("Cd_BaixaRecebivelCartao") Else .CdBaixaRecebivelCartao = 0
                    If (dr("Nm_BandeiraCartao") Is DBNull.Value) = False Then .NmBandeiraCartao = dr("Nm_BandeiraCartao") Else .NmBandeiraCartao = String.Empty
                    If (dr("No_Despesa") Is DBNull.Value) = False Then .NoDespesa = dr("No_Despesa") Else .NoDespesa = 0
                    If (dr("No_CheckSum") Is DBNull.Value) = False Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0

                End With
                oParcelaFechamentoCartaoBandeiraBO.Add(item)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection and reader are released even when
            ' the permission check or the mapping throws. The Nothing check covers a failure that
            ' happens before the DAL call.
            BDados.FecharConexao()
            If dr Is Nothing = False Then
                dr.Close()
            End If
        End Try
        Return oParcelaFechamentoCartaoBandeiraBO
    End Function
    ''' <summary>
    ''' Fetches one record by its four key values. The guard rejects the call only when all four are
    ''' zero, so a single nonzero key is enough: (7, 0, 0, 0) passes, and the DAL receives zeros for
    ''' the other three.
    ''' </summary>
    Public Function Obter(ByRef CdBandeiraCartao As Int32, ByRef CdFechamentoCartao As Int32, ByRef CdPessoaUsuaria As Int32, ByRef NoParcela As Int32) As ParcelaFechamentoCartaoBandeiraBO
        If CdBandeiraCartao = 0 And CdFechamentoCartao = 0 And CdPessoaUsuaria = 0 And NoParcela = 0 Then
            Throw New Exception("Erro na consulta da ParcelaFechamentoCartaoBandeira, não foi informado o código para pesquisa")
        End If
        Dim _ParcelaFechamentoCartaoBandeiraDAL As IParcelaFechamentoCartaoBandeiraDAL = FabricaDeDados.FabricarParcelaFechamentoCartaoBandeiraDAL
        Dim dr As DbDataReader
        Dim oParcelaFechamentoCartaoBandeiraBO As ParcelaFechamentoCartaoBandeiraBO = Nothing
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = _ParcelaFechamentoCartaoBandeiraDAL._obter(BDados, CdBandeiraCartao, CdFechamentoCartao, CdPessoaUsuaria, NoParcela)

            ' Only the first row is read, and any further rows are ignored. When the reader is
            ' empty the result stays Nothing.
            If dr.Read Then
                Dim item As New ParcelaFechamentoCartaoBandeiraBO(BDados)
                With item
                    If (dr("Cd_BandeiraCartao") Is DBNull.Value) = False Then .CdBandeiraCartao = dr("Cd_BandeiraCartao") Else .CdBandeiraCartao = 0
                    If (dr("Cd_FechamentoCartao") Is DBNull.Value) = False Then .CdFechamentoCartao = dr("Cd_FechamentoCartao") Else .CdFechamentoCartao = 0
                    If (dr("Cd_PessoaUsuaria") Is DBNull.Value) = False Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If (dr("Cd_SeqDespesa") Is DBNull.Value) = False Then .CdSeqDespesa = dr("Cd_SeqDespesa") Else .CdSeqDespesa = 0
                    If (dr("Dt_CreditoBanco") Is DBNull.Value) = False Then .DtCreditoBanco = dr("Dt_CreditoBanco") Else .DtCreditoBanco = Nothing
                    If (dr("Ic_Sincronizado") Is DBNull.Value) = False Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = 0
                    If (dr("No_ItemDespesa") Is DBNull.Value) = False Then .NoItemDespesa = dr("No_ItemDespesa") Else .NoItemDespesa = 0
                    If (dr("No_LanCcBancaria") Is DBNull.Value) = False Then .NoLanCcBancaria = dr("No_LanCcBancaria") Else .NoLanCcBancaria = 0
                    If (dr("No_Parcela") Is DBNull.Value) = False Then .NoParcela = dr("No_Parcela") Else .NoParcela = 0
                    If (dr("Vl_Venda") Is DBNull.Value) = False Then .VlVenda = dr("Vl_Venda") Else .VlVenda = 0
                    If (dr("Cd_RecebivelCartao") Is DBNull.Value) = False Then .CdRecebivelCartao = dr("Cd_RecebivelCartao") Else .CdRecebivelCartao = 0
                    If (dr("Cd_BaixaRecebivelCartao") Is DBNull.Value) = False Then .CdBaixaRecebivelCartao = dr("Cd_BaixaRecebivelCartao") Else .CdBaixaRecebivelCartao = 0
                    If (dr("Nm_BandeiraCartao") Is DBNull.Value) = False Then .NmBandeiraCartao = dr("Nm_BandeiraCartao") Else .NmBandeiraCartao = String.Empty
                    If (dr("No_Despesa") Is DBNull.Value) = False Then .NoDespesa = dr("No_Despesa") Else .NoDespesa = 0
                    If (dr("No_CheckSum") Is DBNull.Value) = False Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0
                End With
                oParcelaFechamentoCartaoBandeiraBO = item
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            ' dr has no initializer, which in VB means it starts as Nothing, so this check also
            ' covers a failure before the DAL call.
            If dr Is Nothing = False Then
                dr.Close()
            End If
        End Try
        Return oParcelaFechamentoCartaoBandeiraBO
    End Function

    ''' <summary>
    ''' Same filters and mapping as Consultar, but BDados is never opened or closed here. It is
    ''' meant for callers inside this assembly that already hold an open connection, for instance
    ''' inside a TransactionScope, so the query runs on that connection. Only the reader is closed
    ''' in Finally.
    ''' </summary>
    Friend Overloads Function _consultar(Optional ByVal CdBandeiraCartao As Int32 = 0, Optional ByVal CdFechamentoCartao As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdSeqDespesa As Int32 = 0, Optional ByVal DtCreditoBancoInicial As Date = Nothing, Optional ByVal DtCreditoBancoFinal As Date = Nothing, Optional ByVal NoItemDespesa As Integer = 0, Optional ByVal NoLanCcBancaria As Integer = 0, Optional ByVal NoParcela As Integer = 0) As List(Of ParcelaFechamentoCartaoBandeiraBO)
        Dim _ParcelaFechamentoCartaoBandeiraDAL As IParcelaFechamentoCartaoBandeiraDAL = FabricaDeDados.FabricarParcelaFechamentoCartaoBandeiraDAL()
        Dim dr As DbDataReader = Nothing
        Dim oParcelaFechamentoCartaoBandeiraBO As List(Of ParcelaFechamentoCartaoBandeiraBO) = New List(Of ParcelaFechamentoCartaoBandeiraBO)
        Try
            ' The permission check still runs here, on the caller's connection.
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = _ParcelaFechamentoCartaoBandeiraDAL._consultar(BDados, CdBandeiraCartao, CdFechamentoCartao, CdPessoaUsuaria, CdSeqDespesa, DtCreditoBancoInicial, DtCreditoBancoFinal, NoItemDespesa, NoLanCcBancaria, NoParcela)

            Do While dr.Read
                Dim item As New ParcelaFechamentoCartaoBandeiraBO(BDados)
                With item
                    If (dr("Cd_BandeiraCartao") Is DBNull.Value) = False Then .CdBandeiraCartao = dr("Cd_BandeiraCartao") Else .CdBandeiraCartao = 0
                    If (dr("Cd_FechamentoCartao") Is DBNull.Value) = False Then .CdFechamentoCartao = dr("Cd_FechamentoCartao") Else .CdFechamentoCartao = 0
                    If (dr("Cd_PessoaUsuaria") Is DBNull.Value) = False Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If (dr("Cd_SeqDespesa") Is DBNull.Value) = False Then .CdSeqDespesa = dr("Cd_SeqDespesa") Else .CdSeqDespesa = 0
                    If (dr("Dt_CreditoBanco") Is DBNull.Value) = False Then .DtCreditoBanco = dr("Dt_CreditoBanco") Else .DtCreditoBanco = Nothing
                    If (dr("Ic_Sincronizado") Is DBNull.Value) = False Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = 0
                    If (dr("No_ItemDespesa") Is DBNull.Value) = False Then .NoItemDespesa = dr("No_ItemDespesa") Else .NoItemDespesa = 0
                    If (dr("No_LanCcBancaria") Is DBNull.Value) = False Then .NoLanCcBancaria = dr("No_LanCcBancaria") Else .NoLanCcBancaria = 0
                    If (dr("No_Parcela") Is DBNull.Value) = False Then .NoParcela = dr("No_Parcela") Else .NoParcela = 0
                    If (dr("Vl_Venda") Is DBNull.Value) = False Then .VlVenda = dr("Vl_Venda") Else .VlVenda = 0
                    If (dr("Cd_RecebivelCartao") Is DBNull.Value) = False Then .CdRecebivelCartao = dr("Cd_RecebivelCartao") Else .CdRecebivelCartao = 0
                    If (dr("Cd_BaixaRecebivelCartao") Is DBNull.Value) = False Then .CdBaixaRecebivelCartao = dr("Cd_BaixaRecebivelCartao") Else .CdBaixaRecebivelCartao = 0
                    If (dr("Nm_BandeiraCartao") Is DBNull.Value) = False Then .NmBandeiraCartao = dr("Nm_BandeiraCartao") Else .NmBandeiraCartao = String.Empty
                    If (dr("No_Despesa") Is DBNull.Value) = False Then .NoDespesa = dr("No_Despesa") Else .NoDespesa = 0
                    If (dr("No_CheckSum") Is DBNull.Value) = False Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0

                End With
                oParcelaFechamentoCartaoBandeiraBO.Add(item)
            Loop
        Catch ex As Exception
            Throw ex
        Finally

            If dr Is Nothing = False Then
                dr.Close()
            End If
        End Try
        Return oParcelaFechamentoCartaoBandeiraBO
    End Function
    ''' <summary>
    ''' Friend counterpart of Obter, with the same all-zero guard and first-row-only mapping. It
    ''' leaves the connection in whatever state the caller set, closing only the reader.
    ''' </summary>
    Friend Function _obter(ByRef CdBandeiraCartao As Int32, ByRef CdFechamentoCartao As Int32, ByRef CdPessoaUsuaria As Int32, ByRef NoParcela As Int32) As ParcelaFechamentoCartaoBandeiraBO
        If CdBandeiraCartao = 0 And CdFechamentoCartao = 0 And CdPessoaUsuaria = 0 And NoParcela = 0 Then
            Throw New Exception("Erro na consulta da ParcelaFechamentoCartaoBandeira, não foi informado o código para pesquisa")
        End If
        Dim _ParcelaFechamentoCartaoBandeiraDAL As IParcelaFechamentoCartaoBandeiraDAL = FabricaDeDados.FabricarParcelaFechamentoCartaoBandeiraDAL
        Dim dr As DbDataReader = Nothing
        Dim ParcelaFechamentoCartaoBandeiraBO As ParcelaFechamentoCartaoBandeiraBO = Nothing
        Try
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = _ParcelaFechamentoCartaoBandeiraDAL._obter(BDados, CdBandeiraCartao, CdFechamentoCartao, CdPessoaUsuaria, NoParcela)

            If dr.Read Then
                Dim item As New ParcelaFechamentoCartaoBandeiraBO(BDados)
                With item
                    If (dr("Cd_BandeiraCartao") Is DBNull.Value) = False Then .CdBandeiraCartao = dr("Cd_BandeiraCartao") Else .CdBandeiraCartao = 0
                    If (dr("Cd_FechamentoCartao") Is DBNull.Value) = False Then .CdFechamentoCartao = dr("Cd_FechamentoCartao") Else .CdFechamentoCartao = 0
                    If (dr("Cd_PessoaUsuaria") Is DBNull.Value) = False Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If (dr("Cd_SeqDespesa") Is DBNull.Value) = False Then .CdSeqDespesa = dr("Cd_SeqDespesa") Else .CdSeqDespesa = 0
                    If (dr("Dt_CreditoBanco") Is DBNull.Value) = False Then .DtCreditoBanco = dr("Dt_CreditoBanco") Else .DtCreditoBanco = Nothing
                    If (dr("Ic_Sincronizado") Is DBNull.Value) = False Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = 0
                    If (dr("No_ItemDespesa") Is DBNull.Value) = False Then .NoItemDespesa = dr("No_ItemDespesa") Else .NoItemDespesa = 0
                    If (dr("No_LanCcBancaria") Is DBNull.Value) = False Then .NoLanCcBancaria = dr("No_LanCcBancaria") Else .NoLanCcBancaria = 0
                    If (dr("No_Parcela") Is DBNull.Value) = False Then .NoParcela = dr("No_Parcela") Else .NoParcela = 0
                    If (dr("Vl_Venda") Is DBNull.Value) = False Then .VlVenda = dr("Vl_Venda") Else .VlVenda = 0
                    If (dr("Cd_RecebivelCartao") Is DBNull.Value) = False Then .CdRecebivelCartao = dr("Cd_RecebivelCartao") Else .CdRecebivelCartao = 0
                    If (dr("Cd_BaixaRecebivelCartao") Is DBNull.Value) = False Then .CdBaixaRecebivelCartao = dr("Cd_BaixaRecebivelCartao") Else .CdBaixaRecebivelCartao = 0
                    If (dr("Nm_BandeiraCartao") Is DBNull.Value) = False Then .NmBandeiraCartao = dr("Nm_BandeiraCartao") Else .NmBandeiraCartao = String.Empty
                    If (dr("No_Despesa") Is DBNull.Value) = False Then .NoDespesa = dr("No_Despesa") Else .NoDespesa = 0
                    If (dr("No_CheckSum") Is DBNull.Value) = False Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0
                End With
                ParcelaFechamentoCartaoBandeiraBO = item
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If dr Is Nothing = False Then
                dr.Close()
            End If
        End Try
        Return ParcelaFechamentoCartaoBandeiraBO
    End Function
    ''' <summary>
    ''' Saves every BO in the list whose FoiAtualizado flag is set, all in one new transaction.
    ''' Items without the flag are skipped without touching the database, and an empty list
    ''' completes an empty scope.
    ''' </summary>
    Public Overloads Sub Salvar(ByRef ParcelaFechamentoCartaoBandeiraBO As List(Of ParcelaFechamentoCartaoBandeiraBO))
        Try
            ' This connection serves only the permission check and is opened outside any
            ' transaction.
            Me.BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closed so it can be reopened inside the TransactionScope below. A connection opened
            ' while a scope is active can enlist in its ambient transaction; one opened before the
            ' scope does not.
            Me.BDados.FecharConexao()
            ' RequiresNew starts a transaction independent of any ambient one the caller has, so
            ' this batch commits or rolls back on its own.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each p As ParcelaFechamentoCartaoBandeiraBO In ParcelaFechamentoCartaoBandeiraBO
                    If p.FoiAtualizado Then
                        ' Each BO is rebound to this instance's BancoDeDados before saving, so the
                        ' write goes through the connection opened inside the scope rather than
                        ' whichever BancoDeDados the BO was loaded with.
                        p.DefinirBDados(Me.BDados)
                        p._salvar()
                    End If
                Next
                ' Reached only when every save succeeded. An exception skips it, and disposing the
                ' scope at End Using then rolls back the whole batch: if the third of five flagged
                ' items fails, the first two are undone as well.
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection after the scope has been disposed. If the permission check
            ' threw, this closes that earlier connection instead.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item save. Unlike the list overload it does not check FoiAtualizado, so the item is
    ''' always passed to _salvar, inside its own new transaction.
    ''' </summary>
    Public Overloads Sub Salvar(ByRef ParcelaFechamentoCartaoBandeiraBO As ParcelaFechamentoCartaoBandeiraBO)
        Try
            Me.BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ParcelaFechamentoCartaoBandeiraBO.DefinirBDados(Me.BDados)
                ParcelaFechamentoCartaoBandeiraBO._salvar()
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty BO bound to BDados after checking the Alterar permission. The return value
    ''' is built before Finally runs FecharConexao on that same BancoDeDados, so the new object's
    ''' connection is closed until another method opens it.
    ''' </summary>
    Public Function Novo() As ParcelaFechamentoCartaoBandeiraBO
        Try
            Me.BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return (New ParcelaFechamentoCartaoBandeiraBO(Me.BDados))
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Inserts one BO on a plain open connection, with no TransactionScope, after checking the
    ''' Incluir permission. It returns the Integer produced by the BO's _incluir.
    ''' </summary>
    Public Function Incluir(ByRef ParcelaFechamentoCartaoBandeira As ParcelaFechamentoCartaoBandeiraBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' Binds the BO to this instance's BancoDeDados so that _incluir writes through the
            ' connection opened above.
            ParcelaFechamentoCartaoBandeira.DefinirBDados(Me.BDados)
            Return ParcelaFechamentoCartaoBandeira._incluir
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Updates one BO through its _alterar, with no TransactionScope, so the update commits or
    ''' fails on its own.
    ''' </summary>
    Public Sub Alterar(ByRef ParcelaFechamentoCartaoBandeira As ParcelaFechamentoCartaoBandeiraBO)
        Try
            Me.BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' Rebinding first makes _alterar use this instance's open connection.
            ParcelaFechamentoCartaoBandeira.DefinirBDados(Me.BDados)
            ParcelaFechamentoCartaoBandeira._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the BOs in one new transaction. Unlike Salvar there is no flag filter, so every item
    ''' passed in is deleted, and a failure on any item rolls back the deletions already made in
    ''' this call.
    ''' </summary>
    Public Overloads Sub Excluir(ByRef ParcelaFechamentoCartaoBandeiraBO As List(Of ParcelaFechamentoCartaoBandeiraBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                ' Items are deleted in list order, and each is rebound to the scope's connection
                ' first.
                For Each p As ParcelaFechamentoCartaoBandeiraBO In ParcelaFechamentoCartaoBandeiraBO
                    p.DefinirBDados(Me.BDados)
                    p._excluir()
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
    ''' Single-item delete inside its own new transaction. It follows the same close-and-reopen
    ''' sequence as the list overload, so the connection joins the scope.
    ''' </summary>
    Public Overloads Sub Excluir(ByRef ParcelaFechamentoCartaoBandeiraBO As ParcelaFechamentoCartaoBandeiraBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ParcelaFechamentoCartaoBandeiraBO.DefinirBDados(Me.BDados)
                ParcelaFechamentoCartaoBandeiraBO._excluir()
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Decides permission from the method name alone. The five names Consultar, Incluir, Alterar,
    ''' Excluir and Imprimir yield True, and any other name throws ErroGenericoException instead of
    ''' returning False. The user lookup receives BDados, and each public caller opens the
    ''' connection before reaching this.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim retorno As Boolean = False
        Dim usuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        Select Case dsMetodo
            Case "Consultar" : retorno = True
            Case "Incluir" : retorno = True
            Case "Alterar" : retorno = True
            Case "Excluir" : retorno = True
            Case "Imprimir" : retorno = True
            ' Any other string, for example "Salvar", lands here and aborts the calling method
            ' with this exception.
            Case Else : Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return retorno
    End Function

#Region "Métodos não utilizando Transactions"
    ''' <summary>
    ''' Opens the connection, delegates to the Friend query and closes the connection in Finally,
    ''' which still runs after the Return inside Try. No TransactionScope is involved.
    ''' </summary>
    Public Function ConsultarParcelaFechamentoCartaoBandeira(ByVal CdPessoaUsuaria As Integer, ByVal CdFechamentoCartao As Integer) As List(Of ParcelaFechamentoCartaoBandeiraBO)
        Try
            Me.BDados.AbrirConexao()
            Return _consultarParcelaFechamentoCartaoBandeira(CdPessoaUsuaria, CdFechamentoCartao)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Same open, delegate and close sequence as ConsultarParcelaFechamentoCartaoBandeira, using
    ''' the three-key Friend query.
    ''' </summary>
    Public Function ConsultarParcelaFechamentoCartaoBandeiraParaExclusao(ByVal CdPessoaUsuaria As Integer, ByVal CdFechamentoCartao As Integer, ByVal CdBandeiraCartao As Integer) As List(Of ParcelaFechamentoCartaoBandeiraBO)
        Try
            Me.BDados.AbrirConexao()
            Return _consultarParcelaFechamentoCartaoBandeiraParaExclusao(CdPessoaUsuaria, CdFechamentoCartao, CdBandeiraCartao)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
#End Region

#Region "Métodos Internos"
    ''' <summary>
    ''' Uses a DAL query dedicated to one user and one closing, and maps only nine columns. The
    ''' properties without a column here (CdSeqDespesa, IcSincronizado, NoItemDespesa,
    ''' CdRecebivelCartao, CdBaixaRecebivelCartao and NoCheckSum) keep whatever value the BO
    ''' constructor gives them. BDados must already be open, because only the reader is closed here.
    ''' </summary>
    Friend Function _consultarParcelaFechamentoCartaoBandeira(ByVal CdPessoaUsuaria As Integer, ByVal CdFechamentoCartao As Integer) As List(Of ParcelaFechamentoCartaoBandeiraBO)
        Dim _ParcelaFechamentoCartaoBandeiraDAL As IParcelaFechamentoCartaoBandeiraDAL = FabricaDeDados.FabricarParcelaFechamentoCartaoBandeiraDAL()
        Dim dr As DbDataReader = Nothing
        Dim oParcelaFechamentoCartaoBandeiraBO As List(Of ParcelaFechamentoCartaoBandeiraBO) = New List(Of ParcelaFechamentoCartaoBandeiraBO)
        Try
            dr = _ParcelaFechamentoCartaoBandeiraDAL._consultarParcelaFechamentoCartaoBandeira(BDados, CdPessoaUsuaria, CdFechamentoCartao)
            Do While dr.Read
                Dim item As New ParcelaFechamentoCartaoBandeiraBO(BDados)
                With item
                    If (dr("Cd_FechamentoCartao") Is DBNull.Value) = False Then .CdFechamentoCartao = dr("Cd_FechamentoCartao") Else .CdFechamentoCartao = 0
                    If (dr("Cd_PessoaUsuaria") Is DBNull.Value) = False Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If (dr("Cd_BandeiraCartao") Is DBNull.Value) = False Then .CdBandeiraCartao = dr("Cd_BandeiraCartao") Else .CdBandeiraCartao = 0
                    If (dr("Nm_BandeiraCartao") Is DBNull.Value) = False Then .NmBandeiraCartao = dr("Nm_BandeiraCartao") Else .NmBandeiraCartao = String.Empty
                    If (dr("No_Parcela") Is DBNull.Value) = False Then .NoParcela = dr("No_Parcela") Else .NoParcela = 0
                    If (dr("Dt_CreditoBanco") Is DBNull.Value) = False Then .DtCreditoBanco = dr("Dt_CreditoBanco") Else .DtCreditoBanco = Nothing
                    If (dr("Vl_Venda") Is DBNull.Value) = False Then .VlVenda = dr("Vl_Venda") Else .VlVenda = 0
                    If (dr("No_LanCcBancaria") Is DBNull.Value) = False Then .NoLanCcBancaria = dr("No_LanCcBancaria") Else .NoLanCcBancaria = 0
                    If (dr("No_Despesa") Is DBNull.Value) = False Then .NoDespesa = dr("No_Despesa") Else .NoDespesa = 0
                End With
                oParcelaFechamentoCartaoBandeiraBO.Add(item)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If dr Is Nothing = False Then
                dr.Close()
            End If
        End Try
        Return oParcelaFechamentoCartaoBandeiraBO
    End Function
    ''' <summary>
    ''' Maps six columns: the three keys that filter the query plus NoParcela, NoLanCcBancaria and
    ''' CdSeqDespesa. Every other property keeps the BO's initial value. BDados must already be
    ''' open, and a query with no rows returns an empty list.
    ''' </summary>
    Friend Function _consultarParcelaFechamentoCartaoBandeiraParaExclusao(ByVal CdPessoaUsuaria As Integer, ByVal CdFechamentoCartao As Integer, ByVal CdBandeiraCartao As Integer) As List(Of ParcelaFechamentoCartaoBandeiraBO)
        Dim _ParcelaFechamentoCartaoBandeiraDAL As IParcelaFechamentoCartaoBandeiraDAL = FabricaDeDados.FabricarParcelaFechamentoCartaoBandeiraDAL()
        Dim dr As DbDataReader = Nothing
        Dim oParcelaFechamentoCartaoBandeiraBO As List(Of ParcelaFechamentoCartaoBandeiraBO) = New List(Of ParcelaFechamentoCartaoBandeiraBO)
        Try
            dr = _ParcelaFechamentoCartaoBandeiraDAL._consultarParcelaFechamentoCartaoBandeiraParaExclusao(BDados, CdPessoaUsuaria, CdFechamentoCartao, CdBandeiraCartao)
            Do While dr.Read
                Dim item As New ParcelaFechamentoCartaoBandeiraBO(BDados)
                With item
                    If (dr("Cd_PessoaUsuaria") Is DBNull.Value) = False Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If (dr("Cd_FechamentoCartao") Is DBNull.Value) = False Then .CdFechamentoCartao = dr("Cd_FechamentoCartao") Else .CdFechamentoCartao = 0
                    If (dr("Cd_BandeiraCartao") Is DBNull.Value) = False Then .CdBandeiraCartao = dr("Cd_BandeiraCartao") Else .CdBandeiraCartao = 0
                    If (dr("No_Parcela") Is DBNull.Value) = False Then .NoParcela = dr("No_Parcela") Else .NoParcela = 0
                    If (dr("No_LanCcBancaria") Is DBNull.Value) = False Then .NoLanCcBancaria = dr("No_LanCcBancaria") Else .NoLanCcBancaria = 0
                    If (dr("Cd_SeqDespesa") Is DBNull.Value) = False Then .CdSeqDespesa = dr("Cd_SeqDespesa") Else .CdSeqDespesa = 0

                End With
                oParcelaFechamentoCartaoBandeiraBO.Add(item)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If dr Is Nothing = False Then
                dr.Close()
            End If
        End Try
        Return oParcelaFechamentoCartaoBandeiraBO
    End Function
#End Region

#Region "EVENTOS"
    ''' <summary>
    ''' Declared for progress messages; subscribers receive the text in DsAndamento.
    ''' </summary>
    Public Event AndamentoParcelaFechamentoCartaoBandeira(ByVal DsAndamento As String)
#End Region

End Class
