' Business layer for EDI adjustment records: it checks an operation permission, reads rows through
' the data-access object from FabricaDeDados and turns each row into an AjusteEDIBO, or hands
' existing AjusteEDIBO objects back to their own _salvar, _incluir, _alterar and _excluir methods.
' All methods share the single BancoDeDados and UsuarioVO fixed at construction, and every
' AjusteEDIBO created or saved here is bound to that same BancoDeDados. Public methods follow one
' order: open the connection, call _acessoPermitido, do the work, then close the connection in
' Finally. Batch save and delete close the connection after the check and reopen it inside a new
' TransactionScope, so the batch commits or rolls back as a unit. The Friend _consultar and _obter
' expect the caller to have opened the connection already, and they leave it open.
Imports System.Transactions
Imports System.Data.Common
Imports BriviLio.Valor.Comum

Public Class AjusteEDIBP

    ''' <summary>
    ''' Database handle used by every method here and given to each AjusteEDIBO that is created or
    ''' saved, so they all work over the same connection. It is set only by a constructor and the
    ''' BDados property has no setter.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User handed to Contexto._obterUsuario on every permission check. It is stored as given and
    ''' not validated here.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' Always throws, so an instance can only be obtained through a constructor that supplies
    ''' either a module or an existing database handle.
    ''' </summary>
    Public Sub New()

        MyBase.New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe AjusteEDIBP sem informar o módulo do Sistema")

    End Sub

    ''' <summary>
    ''' Builds a new BancoDeDados for the given module, always with an empty second argument. Each
    ''' listed module maps to a BancoDeDados of that same module. For a module value outside the
    ''' list, no case matches and _BDados stays Nothing. Both parameters are ByRef, but neither is
    ''' reassigned here.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)

        MyBase.New()

        Select Case NoModuloSistema

            Case Comum.Enumerador.ModuloSistema.Recebiveis
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Recebiveis, "")
            Case Comum.Enumerador.ModuloSistema.Consignacao
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Consignacao, "")
            Case Comum.Enumerador.ModuloSistema.Pagamentos
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Pagamentos, "")
            Case Comum.Enumerador.ModuloSistema.Conciliacao
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Conciliacao, "")
            Case Comum.Enumerador.ModuloSistema.Investimentos
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Investimentos, "")
            Case Comum.Enumerador.ModuloSistema.NFe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFe, "")
            Case Comum.Enumerador.ModuloSistema.Ponto
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Ponto, "")
            Case Comum.Enumerador.ModuloSistema.DFe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DFe, "")
            Case Comum.Enumerador.ModuloSistema.DFePapel
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DFePapel, "")
            Case Comum.Enumerador.ModuloSistema.Transportador
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Transportador, "")
        End Select

        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Friend constructor that takes a BancoDeDados already built elsewhere in the assembly instead
    ''' of creating one. This object then shares that handle's connection state with whoever passed
    ''' it in.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)

        MyBase.New()
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' The handle every AjusteEDIBO produced by this class receives, and the one _acessoPermitido
    ''' passes on when loading the user.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

    Public Event AndamentoAjusteEDI(ByVal DsAndamento As String)

#Region " M E T O D O S   B P "

#Region " Consultar "

    ''' <summary>
    ''' Opens the connection and checks the "Consultar" permission. It then passes every filter
    ''' unchanged to the data layer's _consultar and maps each returned row into a new AjusteEDIBO.
    ''' Omitted filters arrive as 0, as an empty string, or as Date.MinValue for dates, because that
    ''' is what Nothing gives a Date. How those values narrow the query is decided by the data
    ''' layer. A query with no rows yields an empty list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional CdPessoaUsuaria As Integer = 0, Optional DsNumeroCartao As String = "", Optional DtPagamentoOriginalInicial As Date = Nothing, Optional DtPagamentoOriginalFinal As Date = Nothing, Optional DtSolicitacaoCancelamentoInicial As Date = Nothing, Optional DtSolicitacaoCancelamentoFinal As Date = Nothing, Optional DtTransacaoOriginalInicial As Date = Nothing, Optional DtTransacaoOriginalFinal As Date = Nothing, Optional IdAjusteEDI As Integer = 0, Optional IdResumoEletronicoCartaoEDI As Integer = 0, Optional NoResumoDeVendaOriginal As Integer = 0, Optional NoTipoAjusteEDI As Integer = 0, Optional VlAjusteEDI As Decimal = 0) As List(Of AjusteEDIBO)

        ' The concrete query code comes from the factory, so changing the data source is done
        ' there and this method stays the same.
        Dim AjusteEDIDAL As IAjusteEDIDAL = FabricaDeDados.FabricarAjusteEDIDAL
        ' Starts as Nothing so Finally can tell whether a reader was ever obtained, for example
        ' when the permission check throws first.
        Dim dbReader As DbDataReader = Nothing
        Dim AjusteEDIBOCol As New List(Of AjusteEDIBO)

        Try
            ' Opened before the permission check because _acessoPermitido loads the user through
            ' BDados.
            Me.BDados.AbrirConexao()

            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dbReader = AjusteEDIDAL._consultar(Me.BDados, CdPessoaUsuaria, DsNumeroCartao, DtPagamentoOriginalInicial, DtPagamentoOriginalFinal, DtSolicitacaoCancelamentoInicial, DtSolicitacaoCancelamentoFinal, DtTransacaoOriginalInicial, DtTransacaoOriginalFinal, IdAjusteEDI, IdResumoEletronicoCartaoEDI, NoResumoDeVendaOriginal, NoTipoAjusteEDI, VlAjusteEDI)

            ' One business object per row, in the order the reader returns them. The loop stops
            ' when Read returns False.
            Do While dbReader.Read
                ' Built on the same BDados, so any later save made through this object goes
                ' through this instance's handle.
                Dim AjusteEDIBO As New AjusteEDIBO(Me.BDados)

                With AjusteEDIBO

                    ' Every column follows the same rule: a DBNull becomes the neutral value of
                    ' the property's type, so no property ever holds DBNull. Integers become 0,
                    ' strings become String.Empty, dates become Date.MinValue and the flag becomes
                    ' False.
                    If Not dbReader("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        ' The reader returns an Object that is converted implicitly on assignment.
                        ' A value that can't convert to the property's type throws here, partway
                        ' through the list.
                        .CdPessoaUsuaria = dbReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not dbReader("Ds_ComprovanteVendaOriginal") Is System.DBNull.Value Then
                        .DsComprovanteVendaOriginal = dbReader("Ds_ComprovanteVendaOriginal")
                    Else
                        .DsComprovanteVendaOriginal = String.Empty
                    End If

                    If Not dbReader("Ds_NumeroCartao") Is System.DBNull.Value Then
                        .DsNumeroCartao = dbReader("Ds_NumeroCartao")
                    Else
                        .DsNumeroCartao = String.Empty
                    End If

                    If Not dbReader("Ds_NumeroDocumento") Is System.DBNull.Value Then
                        .DsNumeroDocumento = dbReader("Ds_NumeroDocumento")
                    Else
                        .DsNumeroDocumento = String.Empty
                    End If

                    If Not dbReader("Ds_Terminal") Is System.DBNull.Value Then
                        .DsTerminal = dbReader("Ds_Terminal")
                    Else
                        .DsTerminal = String.Empty
                    End If

                    If Not dbReader("Ds_TipoAjusteEDI") Is System.DBNull.Value Then
                        .DsTipoAjusteEDI = dbReader("Ds_TipoAjusteEDI")
                    Else
                        .DsTipoAjusteEDI = String.Empty
                    End If

                    ' For example, a row whose Dt_PagamentoOriginal is NULL yields
                    ' DtPagamentoOriginal = Date.MinValue. Callers must read that value as "no
                    ' date", because no real stored date is distinguishable from it here.
                    If Not dbReader("Dt_PagamentoOriginal") Is System.DBNull.Value Then
                        .DtPagamentoOriginal = dbReader("Dt_PagamentoOriginal")
                    Else
                        .DtPagamentoOriginal = Date.MinValue
                    End If

                    If Not dbReader("Dt_SolicitacaoCancelamento") Is System.DBNull.Value Then
                        .DtSolicitacaoCancelamento = dbReader("Dt_SolicitacaoCancelamento")
                    Else
                        .DtSolicitacaoCancelamento = Date.MinValue
                    End If

                    If Not dbReader("Dt_TransacaoOriginal") Is System.DBNull.Value Then
                        .DtTransacaoOriginal = dbReader("Dt_TransacaoOriginal")
                    Else
                        .DtTransacaoOriginal = Date.MinValue
                    End If

                    ' A NULL flag column is read as False, the same as a stored false value.
                    If Not dbReader("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = dbReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not dbReader("Id_AjusteEDI") Is System.DBNull.Value Then
                        .IdAjusteEDI = dbReader("Id_AjusteEDI")
                    Else
                        .IdAjusteEDI = 0
                    End If

                    If Not dbReader("Id_ResumoEletronicoCartaoEDI") Is System.DBNull.Value Then
                        .IdResumoEletronicoCartaoEDI = dbReader("Id_ResumoEletronicoCartaoEDI")
                    Else
                        .IdResumoEletronicoCartaoEDI = 0
                    End If

                    If Not dbReader("No_LanCcBancaria") Is System.DBNull.Value Then
                        .NoLanCcBancaria = dbReader("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = 0
                    End If

                    If Not dbReader("No_ResumoDeVendaOriginal") Is System.DBNull.Value Then
                        .NoResumoDeVendaOriginal = dbReader("No_ResumoDeVendaOriginal")
                    Else
                        .NoResumoDeVendaOriginal = 0
                    End If

                    If Not dbReader("No_TipoAjusteEDI") Is System.DBNull.Value Then
                        .NoTipoAjusteEDI = dbReader("No_TipoAjusteEDI")
                    Else
                        .NoTipoAjusteEDI = 0
                    End If

                    ' A NULL amount becomes 0, so a zero amount in the result may come from either
                    ' a stored zero or a NULL.
                    If Not dbReader("Vl_AjusteEDI") Is System.DBNull.Value Then
                        .VlAjusteEDI = dbReader("Vl_AjusteEDI")
                    Else
                        .VlAjusteEDI = 0
                    End If

                    ' Mapped like the other numeric columns: a NULL becomes 0.
                    If Not dbReader("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = dbReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                AjusteEDIBOCol.Add(AjusteEDIBO)
            Loop

        Catch ex As Exception
            ' Any failure, including the permission exception, reaches the caller after Finally
            ' has run, and no partial list is returned.
            Throw ex
        Finally
            ' Runs on success and on failure. The connection is closed first and the reader
            ' afterwards, and the reader is skipped if it was never created.
            Me.BDados.FecharConexao()

            If dbReader IsNot Nothing Then
                dbReader.Close()
            End If
        End Try

        ' Reached only when nothing was thrown, so the list holds exactly one object per row read.
        Return AjusteEDIBOCol
    End Function

    ''' <summary>
    ''' Fetches at most one adjustment by any combination of the three keys, and at least one key
    ''' must be non-zero. For example, Obter(0, 15, 0) proceeds, while Obter(0, 0, 0) throws before
    ''' any connection is opened. Only the first row is mapped, and when no row matches the method
    ''' returns Nothing, so callers must test the result.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef IdAjusteEDI As Integer, ByRef IdResumoEletronicoCartaoEDI As Integer) As AjusteEDIBO

        ' And evaluates all three comparisons, and the check fails only when every key is 0.
        If CdPessoaUsuaria = 0 And IdAjusteEDI = 0 And IdResumoEletronicoCartaoEDI = 0 Then
            Throw New System.Exception("Erro na consulta da AjusteEDI, não foi informado o código para pesquisa")
        End If

        Dim AjusteEDIDAL As IAjusteEDIDAL = FabricaDeDados.FabricarAjusteEDIDAL
        ' No explicit initializer, but a VB local reference starts as Nothing, so the check in
        ' Finally still works when the query never ran.
        Dim dbReader As DbDataReader
        Dim AjusteEDIBO As AjusteEDIBO = Nothing

        Try
            Me.BDados.AbrirConexao()

            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The three keys go to the data layer exactly as received. Which columns they match is
            ' decided there.
            dbReader = AjusteEDIDAL._obter(Me.BDados, CdPessoaUsuaria, IdAjusteEDI, IdResumoEletronicoCartaoEDI)

            ' If rather than a loop: when the keys match several rows, every row after the first
            ' is ignored.
            If dbReader.Read Then
                AjusteEDIBO = New AjusteEDIBO(Me.BDados)

                With AjusteEDIBO
                    ' Same null-to-default mapping as Consultar: 0, String.Empty, Date.MinValue or
                    ' False in place of DBNull.
                    If Not dbReader("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        .CdPessoaUsuaria = dbReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not dbReader("Ds_ComprovanteVendaOriginal") Is System.DBNull.Value Then
                        .DsComprovanteVendaOriginal = dbReader("Ds_ComprovanteVendaOriginal")
                    Else
                        .DsComprovanteVendaOriginal = String.Empty
                    End If

                    If Not dbReader("Ds_NumeroCartao") Is System.DBNull.Value Then
                        .DsNumeroCartao = dbReader("Ds_NumeroCartao")
                    Else
                        .DsNumeroCartao = String.Empty
                    End If

                    If Not dbReader("Ds_NumeroDocumento") Is System.DBNull.Value Then
                        .DsNumeroDocumento = dbReader("Ds_NumeroDocumento")
                    Else
                        .DsNumeroDocumento = String.Empty
                    End If

                    If Not dbReader("Ds_Terminal") Is System.DBNull.Value Then
                        .DsTerminal = dbReader("Ds_Terminal")
                    Else
                        .DsTerminal = String.Empty
                    End If

                    If Not dbReader("Ds_TipoAjusteEDI") Is System.DBNull.Value Then
                        .DsTipoAjusteEDI = dbReader("Ds_TipoAjusteEDI")
                    Else
                        .DsTipoAjusteEDI = String.Empty
                    End If

                    If Not dbReader("Dt_PagamentoOriginal") Is System.DBNull.Value Then
                        .DtPagamentoOriginal = dbReader("Dt_PagamentoOriginal")
                    Else
                        .DtPagamentoOriginal = Date.MinValue
                    End If

                    If Not dbReader("Dt_SolicitacaoCancelamento") Is System.DBNull.Value Then
                        .DtSolicitacaoCancelamento = dbReader("Dt_SolicitacaoCancelamento")
                    Else
                        .DtSolicitacaoCancelamento = Date.MinValue
                    End If

                    If Not dbReader("Dt_TransacaoOriginal") Is System.DBNull.Value Then
                        .DtTransacaoOriginal = dbReader("Dt_TransacaoOriginal")
                    Else
                        .DtTransacaoOriginal = Date.MinValue
                    End If

                    If Not dbReader("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = dbReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not dbReader("Id_AjusteEDI") Is System.DBNull.Value Then
                        .IdAjusteEDI = dbReader("Id_AjusteEDI")
                    Else
                        .IdAjusteEDI = 0
                    End If

                    If Not dbReader("Id_ResumoEletronicoCartaoEDI") Is System.DBNull.Value Then
                        .IdResumoEletronicoCartaoEDI = dbReader("Id_ResumoEletronicoCartaoEDI")
                    Else
                        .IdResumoEletronicoCartaoEDI = 0
                    End If

                    If Not dbReader("No_LanCcBancaria") Is System.DBNull.Value Then
                        .NoLanCcBancaria = dbReader("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = 0
                    End If

                    If Not dbReader("No_ResumoDeVendaOriginal") Is System.DBNull.Value Then
                        .NoResumoDeVendaOriginal = dbReader("No_ResumoDeVendaOriginal")
                    Else
                        .NoResumoDeVendaOriginal = 0
                    End If

                    If Not dbReader("No_TipoAjusteEDI") Is System.DBNull.Value Then
                        .NoTipoAjusteEDI = dbReader("No_TipoAjusteEDI")
                    Else
                        .NoTipoAjusteEDI = 0
                    End If

                    If Not dbReader("Vl_AjusteEDI") Is System.DBNull.Value Then
                        .VlAjusteEDI = dbReader("Vl_AjusteEDI")
                    Else
                        .VlAjusteEDI = 0
                    End If

                    If Not dbReader("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = dbReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Same cleanup as Consultar: the connection is closed, then the reader if one was
            ' obtained.
            Me.BDados.FecharConexao()

            If dbReader IsNot Nothing Then
                dbReader.Close()
            End If
        End Try

        ' Nothing when no row matched, otherwise the object mapped from the first row.
        Return AjusteEDIBO
    End Function

    ''' <summary>
    ''' Same filters, query and mapping as the public Consultar, but it never opens or closes
    ''' BDados. The caller must already hold an open connection, and it stays open when this
    ''' returns. The permission check still runs and still goes through BDados.
    ''' </summary>
    Friend Function _consultar(Optional CdPessoaUsuaria As Integer = 0, Optional DsNumeroCartao As String = "", Optional DtPagamentoOriginalInicial As Date = Nothing, Optional DtPagamentoOriginalFinal As Date = Nothing, Optional DtSolicitacaoCancelamentoInicial As Date = Nothing, Optional DtSolicitacaoCancelamentoFinal As Date = Nothing, Optional DtTransacaoOriginalInicial As Date = Nothing, Optional DtTransacaoOriginalFinal As Date = Nothing, Optional IdAjusteEDI As Integer = 0, Optional IdResumoEletronicoCartaoEDI As Integer = 0, Optional NoResumoDeVendaOriginal As Integer = 0, Optional NoTipoAjusteEDI As Integer = 0, Optional VlAjusteEDI As Decimal = 0) As List(Of AjusteEDIBO)

        Dim AjusteEDIDAL As IAjusteEDIDAL = FabricaDeDados.FabricarAjusteEDIDAL
        Dim dbReader As DbDataReader = Nothing
        Dim AjusteEDIBOCol As New List(Of AjusteEDIBO)

        Try
            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Runs on whatever connection state BDados already has, which lets the call share the
            ' caller's open connection and transaction.
            dbReader = AjusteEDIDAL._consultar(Me.BDados, CdPessoaUsuaria, DsNumeroCartao, DtPagamentoOriginalInicial, DtPagamentoOriginalFinal, DtSolicitacaoCancelamentoInicial, DtSolicitacaoCancelamentoFinal, DtTransacaoOriginalInicial, DtTransacaoOriginalFinal, IdAjusteEDI, IdResumoEletronicoCartaoEDI, NoResumoDeVendaOriginal, NoTipoAjusteEDI, VlAjusteEDI)

            Do While dbReader.Read
                Dim AjusteEDIBO As New AjusteEDIBO(Me.BDados)

                With AjusteEDIBO

                    ' Null handling matches the public Consultar column for column, so both
                    ' methods return identical objects for the same row.
                    If Not dbReader("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        .CdPessoaUsuaria = dbReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not dbReader("Ds_ComprovanteVendaOriginal") Is System.DBNull.Value Then
                        .DsComprovanteVendaOriginal = dbReader("Ds_ComprovanteVendaOriginal")
                    Else
                        .DsComprovanteVendaOriginal = String.Empty
                    End If

                    If Not dbReader("Ds_NumeroCartao") Is System.DBNull.Value Then
                        .DsNumeroCartao = dbReader("Ds_NumeroCartao")
                    Else
                        .DsNumeroCartao = String.Empty
                    End If

                    If Not dbReader("Ds_NumeroDocumento") Is System.DBNull.Value Then
                        .DsNumeroDocumento = dbReader("Ds_NumeroDocumento")
                    Else
                        .DsNumeroDocumento = String.Empty
                    End If

                    If Not dbReader("Ds_Terminal") Is System.DBNull.Value Then
                        .DsTerminal = dbReader("Ds_Terminal")
                    Else
                        .DsTerminal = String.Empty
                    End If

                    If Not dbReader("Ds_TipoAjusteEDI") Is System.DBNull.Value Then
                        .DsTipoAjusteEDI = dbReader("Ds_TipoAjusteEDI")
                    Else
                        .DsTipoAjusteEDI = String.Empty
                    End If

                    If Not dbReader("Dt_PagamentoOriginal") Is System.DBNull.Value Then
                        .DtPagamentoOriginal = dbReader("Dt_PagamentoOriginal")
                    Else
                        .DtPagamentoOriginal = Date.MinValue
                    End If

                    If Not dbReader("Dt_SolicitacaoCancelamento") Is System.DBNull.Value Then
                        .DtSolicitacaoCancelamento = dbReader("Dt_SolicitacaoCancelamento")
                    Else
                        .DtSolicitacaoCancelamento = Date.MinValue
                    End If

                    If Not dbReader("Dt_TransacaoOriginal") Is System.DBNull.Value Then
                        .DtTransacaoOriginal = dbReader("Dt_TransacaoOriginal")
                    Else
                        .DtTransacaoOriginal = Date.MinValue
                    End If

                    If Not dbReader("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = dbReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not dbReader("Id_AjusteEDI") Is System.DBNull.Value Then
                        .IdAjusteEDI = dbReader("Id_AjusteEDI")
                    Else
                        .IdAjusteEDI = 0
                    End If

                    If Not dbReader("Id_ResumoEletronicoCartaoEDI") Is System.DBNull.Value Then
                        .IdResumoEletronicoCartaoEDI = dbReader("Id_ResumoEletronicoCartaoEDI")
                    Else
                        .IdResumoEletronicoCartaoEDI = 0
                    End If

                    If Not dbReader("No_LanCcBancaria") Is System.DBNull.Value Then
                        .NoLanCcBancaria = dbReader("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = 0
                    End If

                    If Not dbReader("No_ResumoDeVendaOriginal") Is System.DBNull.Value Then
                        .NoResumoDeVendaOriginal = dbReader("No_ResumoDeVendaOriginal")
                    Else
                        .NoResumoDeVendaOriginal = 0
                    End If

                    If Not dbReader("No_TipoAjusteEDI") Is System.DBNull.Value Then
                        .NoTipoAjusteEDI = dbReader("No_TipoAjusteEDI")
                    Else
                        .NoTipoAjusteEDI = 0
                    End If

                    If Not dbReader("Vl_AjusteEDI") Is System.DBNull.Value Then
                        .VlAjusteEDI = dbReader("Vl_AjusteEDI")
                    Else
                        .VlAjusteEDI = 0
                    End If

                    If Not dbReader("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = dbReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                AjusteEDIBOCol.Add(AjusteEDIBO)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is released here. The connection belongs to the caller.
            If dbReader IsNot Nothing Then
                dbReader.Close()
            End If
        End Try

        Return AjusteEDIBOCol
    End Function

    ''' <summary>
    ''' Counterpart of Obter that leaves connection handling to the caller: same non-zero key rule
    ''' and same first-row-only mapping, with BDados assumed open on entry and left open on exit.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef IdAjusteEDI As Integer, ByRef IdResumoEletronicoCartaoEDI As Integer) As AjusteEDIBO

        ' Checked before any data access, so a call with all three keys at 0 fails without
        ' touching the connection.
        If CdPessoaUsuaria = 0 And IdAjusteEDI = 0 And IdResumoEletronicoCartaoEDI = 0 Then
            Throw New System.Exception("Erro na consulta da AjusteEDI, não foi informado o código para pesquisa")
        End If

        Dim AjusteEDIDAL As IAjusteEDIDAL = FabricaDeDados.FabricarAjusteEDIDAL
        Dim dbReader As DbDataReader
        Dim AjusteEDIBO As AjusteEDIBO = Nothing

        Try
            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dbReader = AjusteEDIDAL._obter(Me.BDados, CdPessoaUsuaria, IdAjusteEDI, IdResumoEletronicoCartaoEDI)

            ' No row leaves AjusteEDIBO as Nothing, which is then returned.
            If dbReader.Read Then
                AjusteEDIBO = New AjusteEDIBO(Me.BDados)

                With AjusteEDIBO
                    If Not dbReader("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        .CdPessoaUsuaria = dbReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not dbReader("Ds_ComprovanteVendaOriginal") Is System.DBNull.Value Then
                        .DsComprovanteVendaOriginal = dbReader("Ds_ComprovanteVendaOriginal")
                    Else
                        .DsComprovanteVendaOriginal = String.Empty
                    End If

                    If Not dbReader("Ds_NumeroCartao") Is System.DBNull.Value Then
                        .DsNumeroCartao = dbReader("Ds_NumeroCartao")
                    Else
                        .DsNumeroCartao = String.Empty
                    End If

                    If Not dbReader("Ds_NumeroDocumento") Is System.DBNull.Value Then
                        .DsNumeroDocumento = dbReader("Ds_NumeroDocumento")
                    Else
                        .DsNumeroDocumento = String.Empty
                    End If

                    If Not dbReader("Ds_Terminal") Is System.DBNull.Value Then
                        .DsTerminal = dbReader("Ds_Terminal")
                    Else
                        .DsTerminal = String.Empty
                    End If

                    If Not dbReader("Ds_TipoAjusteEDI") Is System.DBNull.Value Then
                        .DsTipoAjusteEDI = dbReader("Ds_TipoAjusteEDI")
                    Else
                        .DsTipoAjusteEDI = String.Empty
                    End If

                    If Not dbReader("Dt_PagamentoOriginal") Is System.DBNull.Value Then
                        .DtPagamentoOriginal = dbReader("Dt_PagamentoOriginal")
                    Else
                        .DtPagamentoOriginal = Date.MinValue
                    End If

                    If Not dbReader("Dt_SolicitacaoCancelamento") Is System.DBNull.Value Then
                        .DtSolicitacaoCancelamento = dbReader("Dt_SolicitacaoCancelamento")
                    Else
                        .DtSolicitacaoCancelamento = Date.MinValue
                    End If

                    If Not dbReader("Dt_TransacaoOriginal") Is System.DBNull.Value Then
                        .DtTransacaoOriginal = dbReader("Dt_TransacaoOriginal")
                    Else
                        .DtTransacaoOriginal = Date.MinValue
                    End If

                    If Not dbReader("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = dbReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not dbReader("Id_AjusteEDI") Is System.DBNull.Value Then
                        .IdAjusteEDI = dbReader("Id_AjusteEDI")
                    Else
                        .IdAjusteEDI = 0
                    End If

                    If Not dbReader("Id_ResumoEletronicoCartaoEDI") Is System.DBNull.Value Then
                        .IdResumoEletronicoCartaoEDI = dbReader("Id_ResumoEletronicoCartaoEDI")
                    Else
                        .IdResumoEletronicoCartaoEDI = 0
                    End If

                    If Not dbReader("No_LanCcBancaria") Is System.DBNull.Value Then
                        .NoLanCcBancaria = dbReader("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = 0
                    End If

                    If Not dbReader("No_ResumoDeVendaOriginal") Is System.DBNull.Value Then
                        .NoResumoDeVendaOriginal = dbReader("No_ResumoDeVendaOriginal")
                    Else
                        .NoResumoDeVendaOriginal = 0
                    End If

                    If Not dbReader("No_TipoAjusteEDI") Is System.DBNull.Value Then
                        .NoTipoAjusteEDI = dbReader("No_TipoAjusteEDI")
                    Else
                        .NoTipoAjusteEDI = 0
                    End If

                    If Not dbReader("Vl_AjusteEDI") Is System.DBNull.Value Then
                        .VlAjusteEDI = dbReader("Vl_AjusteEDI")
                    Else
                        .VlAjusteEDI = 0
                    End If

                    If Not dbReader("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = dbReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is not closed here. The caller that opened it must close it.
            If dbReader IsNot Nothing Then
                dbReader.Close()
            End If
        End Try

        Return AjusteEDIBO
    End Function

#End Region

#Region " Salvar "

    ''' <summary>
    ''' Saves every object in the list whose FoiAtualizado is True, all inside one new transaction.
    ''' Objects not marked as updated are skipped and cause no database work.
    ''' </summary>
    Public Sub Salvar(ByRef AjusteEDIBO As List(Of AjusteEDIBO))

        Try
            Me.BDados.AbrirConexao()

            ' The permission check runs on its own short-lived connection, opened just above and
            ' closed just below.
            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closed so the connection is opened again inside the TransactionScope below, while
            ' the new transaction is ambient.
            Me.BDados.FecharConexao()

            ' RequiresNew starts an independent transaction even when the caller already has one,
            ' so this batch commits or rolls back on its own, separately from any outer work.
            Using Scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                ' An empty list, or one with no updated items, still opens and completes the scope
                ' without writing anything.
                For Each i In AjusteEDIBO
                    If i.FoiAtualizado Then
                        ' Each object is rebound to this instance's handle before saving, so it
                        ' writes over the connection opened inside the scope, whatever handle it
                        ' was created with.
                        i.DefinirBDados(Me.BDados)
                        i._salvar()
                    End If
                Next

                ' Reached only if every _salvar succeeded. If any one throws, the scope is
                ' disposed without Complete and the whole transaction rolls back, including the
                ' items already saved in this loop.
                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope has been disposed, and closes the connection on both the
            ' success and failure paths.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object version of the batch save. It calls _salvar without checking FoiAtualizado,
    ''' inside its own RequiresNew transaction, after the same check-then-reopen sequence.
    ''' </summary>
    Public Sub Salvar(ByRef AjusteEDIBO As AjusteEDIBO)

        Try
            Me.BDados.AbrirConexao()

            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()

            Using Scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' Rebinding before _salvar makes the object use the connection opened within this
                ' transaction scope.
                AjusteEDIBO.DefinirBDados(Me.BDados)
                AjusteEDIBO._salvar()
                ' Without this call, disposing the scope rolls the save back.
                Scope.Complete()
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
    ''' Returns a fresh AjusteEDIBO bound to BDados once the "Incluir" permission passes, and writes
    ''' nothing. The connection is opened only for the permission check, and Finally closes it even
    ''' though Return sits inside the Try.
    ''' </summary>
    Public Function Novo() As AjusteEDIBO

        Try
            Me.BDados.AbrirConexao()

            If Me._acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The new object shares this instance's handle, so a later Incluir or Salvar rebinds
            ' it to the same BancoDeDados.
            Return New AjusteEDIBO(Me.BDados)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

#End Region

#Region " Incluir "

    ''' <summary>
    ''' Inserts one object by binding it to BDados and returning whatever its _incluir returns.
    ''' Unlike Salvar and Excluir, it opens no TransactionScope, so the insert runs under whatever
    ''' transaction the caller already has, if any.
    ''' </summary>
    Public Function Incluir(ByRef AjusteEDI As AjusteEDIBO) As Integer

        Try
            Me.BDados.AbrirConexao()

            If Me._acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' Binding must come before _incluir so the insert runs on the connection opened above.
            AjusteEDI.DefinirBDados(Me.BDados)

            ' Finally still closes the connection after this value is computed and before the
            ' caller receives it.
            Return AjusteEDI._incluir()

        Catch ex As Exception

            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

#End Region

#Region " Alterar "

    ''' <summary>
    ''' Updates one object through its _alterar once the "Alterar" permission passes. Like Incluir,
    ''' it opens no TransactionScope of its own and keeps a single connection open from the check
    ''' through the update.
    ''' </summary>
    Public Sub Alterar(ByRef AjusteEDI As AjusteEDIBO)

        Try
            Me.BDados.AbrirConexao()

            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Rebinds the object so _alterar writes over this instance's open connection.
            AjusteEDI.DefinirBDados(Me.BDados)

            AjusteEDI._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region " Excluir "

    ''' <summary>
    ''' Deletes every object in the list inside one new transaction, with no FoiAtualizado filter.
    ''' If any _excluir throws, every deletion already made in the batch is rolled back.
    ''' </summary>
    Public Sub Excluir(ByRef AjusteEDIBO As List(Of AjusteEDIBO), Optional ByVal IcSincronizando As Boolean = False)

        Try
            Me.BDados.AbrirConexao()

            If Me._acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Closed after the permission check so the connection is reopened inside the
            ' RequiresNew scope below.
            Me.BDados.FecharConexao()

            Using Scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                ' Objects are deleted in list order. An empty list completes the scope without
                ' touching any rows.
                For Each i In AjusteEDIBO
                    i.DefinirBDados(Me.BDados)
                    i._excluir()
                Next

                ' Commits all deletions together. Skipped when any deletion throws, which makes
                ' disposal roll the batch back.
                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object delete that follows the same open, check, close and reopen sequence inside its
    ''' own RequiresNew transaction as the batch version.
    ''' </summary>
    Public Sub Excluir(ByRef AjusteEDIBO As AjusteEDIBO, Optional ByVal IcSincronizando As Boolean = False)

        Try
            Me.BDados.AbrirConexao()

            If Me._acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using Scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                AjusteEDIBO.DefinirBDados(Me.BDados)
                AjusteEDIBO._excluir()
                ' Without this call, leaving the Using block undoes the delete.
                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region " Acesso Permitido "

    ''' <summary>
    ''' Maps an operation name to a permission flag. Each of the five recognised names (Consultar,
    ''' Incluir, Alterar, Excluir, Imprimir) yields True, so the callers' "no permission" branches
    ''' are not taken for those names. Any other name throws instead of returning False. It passes
    ''' BDados to Contexto._obterUsuario, and the public methods open the connection before calling
    ''' it.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim permissao As Boolean = False

        Dim Usuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                permissao = True
            Case "Incluir"
                permissao = True
            Case "Alterar"
                permissao = True
            Case "Excluir"
                permissao = True
            Case "Imprimir"
                permissao = True
            Case Else
                ' The message embeds the unrecognised name. For example, dsMetodo = "Imprimir2"
                ' produces "O usuário não tem permissão para modulo  : Imprimir2 procure o suporte
                ' técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return permissao
    End Function

#End Region

#End Region

End Class
