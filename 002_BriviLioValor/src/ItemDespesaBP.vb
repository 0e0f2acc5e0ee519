' Business layer for ItemDespesaBO records. It builds a BancoDeDados for the chosen system module
' and checks permission through _acessoPermitido. Reads go through the IItemDespesaDAL made by
' FabricaDeDados, and each row is mapped onto a new ItemDespesaBO. Writes hand this class's
' BancoDeDados to the business objects and let them save, insert, change or delete themselves. The
' public methods open the connection and close it in Finally, while the Friend _consultar and
' _obter leave the connection to the caller; saves and deletes reopen it inside a RequiresNew
' TransactionScope, so their work commits only when ts.Complete is reached.
Imports System.Data.Common
Imports BriviLio.Valor.Comum

''' <summary>Classe que controla as regras de negócio de ItemDespesaBP</summary>
Public Class ItemDespesaBP

#Region "Atributos"
    ''' <summary>
    ''' Connection holder used by every method here and passed to each ItemDespesaBO, through its
    ''' constructor or DefinirBDados, so the objects work on the same connection this class opens
    ''' and closes.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User data handed to Contexto._obterUsuario on every permission check; it is stored as given
    ''' and never changed in this class.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
#End Region

#Region "Construtores"
    ''' <summary>
    ''' Always throws ContrutorBPSemModuloException, so a usable instance can only come from one of
    ''' the two constructors that set the database holder and the user.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ItemDespesaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds the BancoDeDados for the given module; a module value not among these cases leaves
    ''' _BDados as Nothing. Both arguments are ByRef but neither is reassigned here.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.ValorCFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorCFe, "")
            Case Enumerador.ModuloSistema.ValorCTe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorCTe, "")
            Case Enumerador.ModuloSistema.ValorNCA
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorNCA, "")
            Case Enumerador.ModuloSistema.ValorNF
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorNF, "")
            Case Enumerador.ModuloSistema.ValorNFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorNFe, "")
            Case Enumerador.ModuloSistema.ValorPDV
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorPDV, "")
            Case Enumerador.ModuloSistema.ValorReinf
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorReinf, "")
            Case Enumerador.ModuloSistema.ValorCNAB
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorCNAB, "")
            Case Enumerador.ModuloSistema.ValorContab
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorContab, "")
            Case Enumerador.ModuloSistema.ValorFINANC
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorFINANC, "")
            Case Enumerador.ModuloSistema.ValorMDFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorMDFe, "")
        End Select
        ' The user is stored whatever the module, and every permission check reads it.
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados created elsewhere, so this object shares that holder's connection
    ''' state; no module selection takes place.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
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
    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region

#Region "Eventos DCTDC"
    Event AndamentoItemDespesa(ByVal DsAndamento As String)
#End Region


#Region "Métodos Públicos"


    ''' <summary>
    ''' Lists the item rows for the three filters. Each filter defaults to 0 and is passed unchanged
    ''' to the DAL, which decides how a zero filter is applied. When no row comes back, the result
    ''' is an empty list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0,
                                    Optional ByVal CdSeqDespesa As Integer = 0,
                                    Optional ByVal NoItemDespesa As Integer = 0) As List(Of ItemDespesaBO)
        ' The DAL implementation is chosen by FabricaDeDados; this class relies only on the
        ' IItemDespesaDAL interface and on a DbDataReader whose columns carry the names read
        ' below.
        Dim ItemDespesaDAL As IItemDespesaDAL = FabricaDeDados.FabricarItemDespesaDAL()
        Dim DReader As DbDataReader = Nothing
        Dim ItemDespesa As BriviLio.Valor.ItemDespesaBO
        Dim ListaItemDespesa As New List(Of ItemDespesaBO)

        Try
            Me.BDados.AbrirConexao()
            ' The permission check runs after the connection is opened, because _acessoPermitido
            ' looks up the user through Contexto with this same BDados.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DReader = ItemDespesaDAL._consultar(Me.BDados, CdPessoaUsuaria, CdSeqDespesa, NoItemDespesa)
            ' Read returns False once the rows run out, so an empty result leaves ListaItemDespesa
            ' empty. All rows are turned into objects here, before Finally closes the connection
            ' and the reader.
            Do While DReader.Read

                ' Each row gets a fresh ItemDespesaBO bound to this BDados, so later saves through
                ' that object use the same connection holder.
                ItemDespesa = New ItemDespesaBO(Me.BDados)

                With ItemDespesa

                    ' Every column follows one rule: a DBNull value becomes Nothing, which turns
                    ' into the default of the property's type, and a non-null value is assigned as
                    ' the reader returns it.
                    If DReader("Cd_CentroDeResultado") IsNot Convert.DBNull Then
                        .CdCentroDeResultado = DReader("Cd_CentroDeResultado")
                    Else
                        .CdCentroDeResultado = Nothing
                    End If
                    If DReader("Cd_ContaGerencial") IsNot Convert.DBNull Then
                        .CdContaGerencial = DReader("Cd_ContaGerencial")
                    Else
                        .CdContaGerencial = Nothing
                    End If
                    If DReader("Cd_PessoaUsuaria") IsNot Convert.DBNull Then
                        .CdPessoaUsuaria = DReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If DReader("Cd_SeqDespesa") IsNot Convert.DBNull Then
                        .CdSeqDespesa = DReader("Cd_SeqDespesa")
                    Else
                        .CdSeqDespesa = Nothing
                    End If
                    If DReader("Ic_Sincronizado") IsNot Convert.DBNull Then
                        .IcSincronizado = DReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    ' The text columns Nm_HistoricoComplementar, Nm_ContaGerencial and
                    ' Nm_CentroDeResultado map DBNull to String.Empty instead of Nothing.
                    If DReader("Nm_HistoricoComplementar") IsNot Convert.DBNull Then
                        .NmHistoricoComplementar = DReader("Nm_HistoricoComplementar")
                    Else
                        .NmHistoricoComplementar = String.Empty
                    End If
                    If DReader("No_ItemDespesa") IsNot Convert.DBNull Then
                        .NoItemDespesa = DReader("No_ItemDespesa")
                    Else
                        .NoItemDespesa = Nothing
                    End If
                    If DReader("Vl_Lancamento") IsNot Convert.DBNull Then
                        .VlLancamento = DReader("Vl_Lancamento")
                    Else
                        .VlLancamento = Nothing
                    End If
                    If DReader("Nm_ContaGerencial") IsNot Convert.DBNull Then
                        .NmContaGerencial = DReader("Nm_ContaGerencial")
                    Else
                        .NmContaGerencial = String.Empty
                    End If
                    If DReader("Nm_CentroDeResultado") IsNot Convert.DBNull Then
                        .NmCentroDeResultado = DReader("Nm_CentroDeResultado")
                    Else
                        .NmCentroDeResultado = String.Empty
                    End If
                    ' No_CheckSum is copied like the other columns; nothing in this class computes
                    ' or compares it.
                    If DReader("No_CheckSum") IsNot Convert.DBNull Then
                        .NoCheckSum = DReader("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With
                ' Items are added in the order the reader returns them, with no sorting or removal
                ' of repeats here.
                ListaItemDespesa.Add(ItemDespesa)

            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed on success and on failure; an exception from the DAL or
            ' from the mapping still reaches the caller through the Catch.
            Me.BDados.FecharConexao()
            If DReader IsNot Nothing Then
                DReader.Close()
            End If
        End Try
        Return ListaItemDespesa
    End Function
    ''' <summary>
    ''' Returns the single item identified by the three keys, or Nothing when the reader yields no
    ''' row. If several rows come back, only the first is mapped.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdSeqDespesa As Integer, ByRef NoItemDespesa As Integer) As ItemDespesaBO
        ' Rejects the call only when all three keys are 0. For example, (5, 0, 0) passes and
        ' reaches the DAL, while (0, 0, 0) throws before any connection is opened. And evaluates
        ' all three comparisons, none of which has side effects.
        If CdPessoaUsuaria = Nothing And
                            CdSeqDespesa = Nothing And
                            NoItemDespesa = Nothing Then
            Throw New Exception("Erro na consulta da ItemDespesa, não foi informado o código para pesquisa")
        End If
        Dim ItemDespesaDAL As IItemDespesaDAL = FabricaDeDados.FabricarItemDespesaDAL()
        Dim DReader As DbDataReader
        Dim ItemDespesa As BriviLio.Valor.ItemDespesaBO = Nothing
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DReader = ItemDespesaDAL._obter(Me.BDados, CdPessoaUsuaria, CdSeqDespesa, NoItemDespesa)

            If DReader.Read Then
                ' The mapping below is the same as in Consultar, including String.Empty for the
                ' Nm_ columns and Nothing for the other DBNull values.
                ItemDespesa = New ItemDespesaBO(Me.BDados)

                With ItemDespesa

                    If DReader("Cd_CentroDeResultado") IsNot Convert.DBNull Then
                        .CdCentroDeResultado = DReader("Cd_CentroDeResultado")
                    Else
                        .CdCentroDeResultado = Nothing
                    End If
                    If DReader("Cd_ContaGerencial") IsNot Convert.DBNull Then
                        .CdContaGerencial = DReader("Cd_ContaGerencial")
                    Else
                        .CdContaGerencial = Nothing
                    End If
                    If DReader("Cd_PessoaUsuaria") IsNot Convert.DBNull Then
                        .CdPessoaUsuaria = DReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If DReader("Cd_SeqDespesa") IsNot Convert.DBNull Then
                        .CdSeqDespesa = DReader("Cd_SeqDespesa")
                    Else
                        .CdSeqDespesa = Nothing
                    End If
                    If DReader("Ic_Sincronizado") IsNot Convert.DBNull Then
                        .IcSincronizado = DReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If DReader("Nm_HistoricoComplementar") IsNot Convert.DBNull Then
                        .NmHistoricoComplementar = DReader("Nm_HistoricoComplementar")
                    Else
                        .NmHistoricoComplementar = String.Empty
                    End If
                    If DReader("No_ItemDespesa") IsNot Convert.DBNull Then
                        .NoItemDespesa = DReader("No_ItemDespesa")
                    Else
                        .NoItemDespesa = Nothing
                    End If
                    If DReader("Vl_Lancamento") IsNot Convert.DBNull Then
                        .VlLancamento = DReader("Vl_Lancamento")
                    Else
                        .VlLancamento = Nothing
                    End If
                    If DReader("Nm_ContaGerencial") IsNot Convert.DBNull Then
                        .NmContaGerencial = DReader("Nm_ContaGerencial")
                    Else
                        .NmContaGerencial = String.Empty
                    End If
                    If DReader("Nm_CentroDeResultado") IsNot Convert.DBNull Then
                        .NmCentroDeResultado = DReader("Nm_CentroDeResultado")
                    Else
                        .NmCentroDeResultado = String.Empty
                    End If
                    If DReader("No_CheckSum") IsNot Convert.DBNull Then
                        .NoCheckSum = DReader("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If DReader IsNot Nothing Then
                DReader.Close()
            End If
        End Try
        Return ItemDespesa
    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes the connection, so BDados must
    ''' already be open, for example when it is shared through the Friend constructor. Only the
    ''' reader is closed in Finally.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0,
                                    Optional ByVal CdSeqDespesa As Integer = 0,
                                    Optional ByVal NoItemDespesa As Integer = 0) As List(Of ItemDespesaBO)
        Dim ItemDespesaDAL As IItemDespesaDAL = FabricaDeDados.FabricarItemDespesaDAL()
        Dim DReader As DbDataReader = Nothing
        Dim ItemDespesa As BriviLio.Valor.ItemDespesaBO
        Dim ListaItemDespesa As New List(Of ItemDespesaBO)

        Try
            ' The permission lookup also runs on the connection the caller opened.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DReader = ItemDespesaDAL._consultar(Me.BDados, CdPessoaUsuaria, CdSeqDespesa, NoItemDespesa)
            Do While DReader.Read

                ItemDespesa = New ItemDespesaBO(Me.BDados)

                With ItemDespesa

                    If DReader("Cd_CentroDeResultado") IsNot Convert.DBNull Then
                        .CdCentroDeResultado = DReader("Cd_CentroDeResultado")
                    Else
                        .CdCentroDeResultado = Nothing
                    End If
                    If DReader("Cd_ContaGerencial") IsNot Convert.DBNull Then
                        .CdContaGerencial = DReader("Cd_ContaGerencial")
                    Else
                        .CdContaGerencial = Nothing
                    End If
                    If DReader("Cd_PessoaUsuaria") IsNot Convert.DBNull Then
                        .CdPessoaUsuaria = DReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If DReader("Cd_SeqDespesa") IsNot Convert.DBNull Then
                        .CdSeqDespesa = DReader("Cd_SeqDespesa")
                    Else
                        .CdSeqDespesa = Nothing
                    End If
                    If DReader("Ic_Sincronizado") IsNot Convert.DBNull Then
                        .IcSincronizado = DReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If DReader("Nm_HistoricoComplementar") IsNot Convert.DBNull Then
                        .NmHistoricoComplementar = DReader("Nm_HistoricoComplementar")
                    Else
                        .NmHistoricoComplementar = String.Empty
                    End If
                    If DReader("No_ItemDespesa") IsNot Convert.DBNull Then
                        .NoItemDespesa = DReader("No_ItemDespesa")
                    Else
                        .NoItemDespesa = Nothing
                    End If
                    If DReader("Vl_Lancamento") IsNot Convert.DBNull Then
                        .VlLancamento = DReader("Vl_Lancamento")
                    Else
                        .VlLancamento = Nothing
                    End If
                    If DReader("Nm_ContaGerencial") IsNot Convert.DBNull Then
                        .NmContaGerencial = DReader("Nm_ContaGerencial")
                    Else
                        .NmContaGerencial = String.Empty
                    End If
                    If DReader("Nm_CentroDeResultado") IsNot Convert.DBNull Then
                        .NmCentroDeResultado = DReader("Nm_CentroDeResultado")
                    Else
                        .NmCentroDeResultado = String.Empty
                    End If
                    If DReader("No_CheckSum") IsNot Convert.DBNull Then
                        .NoCheckSum = DReader("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With
                ListaItemDespesa.Add(ItemDespesa)

            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Unlike Consultar, this leaves the connection open, because the caller controls it.
            If DReader IsNot Nothing Then
                DReader.Close()
            End If
        End Try
        Return ListaItemDespesa
    End Function
    ''' <summary>
    ''' Counterpart of Obter with the same all-zero key check and first-row mapping, running on a
    ''' connection the caller has already opened.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdSeqDespesa As Integer, ByRef NoItemDespesa As Integer) As ItemDespesaBO
        If CdPessoaUsuaria = Nothing And
                            CdSeqDespesa = Nothing And
                            NoItemDespesa = Nothing Then
            Throw New Exception("Erro na consulta da ItemDespesa, não foi informado o código para pesquisa")
        End If
        Dim ItemDespesaDAL As IItemDespesaDAL = FabricaDeDados.FabricarItemDespesaDAL()
        Dim DReader As DbDataReader
        Dim ItemDespesa As BriviLio.Valor.ItemDespesaBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DReader = ItemDespesaDAL._obter(Me.BDados, CdPessoaUsuaria, CdSeqDespesa, NoItemDespesa)

            If DReader.Read Then
                ItemDespesa = New ItemDespesaBO(Me.BDados)

                With ItemDespesa

                    If DReader("Cd_CentroDeResultado") IsNot Convert.DBNull Then
                        .CdCentroDeResultado = DReader("Cd_CentroDeResultado")
                    Else
                        .CdCentroDeResultado = Nothing
                    End If
                    If DReader("Cd_ContaGerencial") IsNot Convert.DBNull Then
                        .CdContaGerencial = DReader("Cd_ContaGerencial")
                    Else
                        .CdContaGerencial = Nothing
                    End If
                    If DReader("Cd_PessoaUsuaria") IsNot Convert.DBNull Then
                        .CdPessoaUsuaria = DReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If DReader("Cd_SeqDespesa") IsNot Convert.DBNull Then
                        .CdSeqDespesa = DReader("Cd_SeqDespesa")
                    Else
                        .CdSeqDespesa = Nothing
                    End If
                    If DReader("Ic_Sincronizado") IsNot Convert.DBNull Then
                        .IcSincronizado = DReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If DReader("Nm_HistoricoComplementar") IsNot Convert.DBNull Then
                        .NmHistoricoComplementar = DReader("Nm_HistoricoComplementar")
                    Else
                        .NmHistoricoComplementar = String.Empty
                    End If
                    If DReader("No_ItemDespesa") IsNot Convert.DBNull Then
                        .NoItemDespesa = DReader("No_ItemDespesa")
                    Else
                        .NoItemDespesa = Nothing
                    End If
                    If DReader("Vl_Lancamento") IsNot Convert.DBNull Then
                        .VlLancamento = DReader("Vl_Lancamento")
                    Else
                        .VlLancamento = Nothing
                    End If
                    If DReader("Nm_ContaGerencial") IsNot Convert.DBNull Then
                        .NmContaGerencial = DReader("Nm_ContaGerencial")
                    Else
                        .NmContaGerencial = String.Empty
                    End If
                    If DReader("Nm_CentroDeResultado") IsNot Convert.DBNull Then
                        .NmCentroDeResultado = DReader("Nm_CentroDeResultado")
                    Else
                        .NmCentroDeResultado = String.Empty
                    End If
                    If DReader("No_CheckSum") IsNot Convert.DBNull Then
                        .NoCheckSum = DReader("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            If DReader IsNot Nothing Then
                DReader.Close()
            End If
        End Try
        Return ItemDespesa
    End Function
    ''' <summary>
    ''' Saves, in one new transaction, only the items whose FoiAtualizado returns True; unchanged
    ''' items are skipped without touching the database. If any _salvar throws, ts.Complete is never
    ''' reached, and disposing the scope rolls back the saves already made in it.
    ''' </summary>
    Public Sub Salvar(ByRef ItemDespesaBO As List(Of ItemDespesaBO))
        Try

            ' The permission check uses a short-lived connection that is closed again before the
            ' scope begins, so the connection used for the saves is opened inside the
            ' TransactionScope.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closing here lets the next AbrirConexao run inside the new scope rather than reusing
            ' a connection opened before it existed.
            Me.BDados.FecharConexao()

            ' RequiresNew starts a transaction independent of any ambient one the caller holds, so
            ' these saves commit or roll back on their own, whatever happens to an outer
            ' transaction.
            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' An empty list opens the scope, saves nothing and still completes it.
                For Each _ItemDespesaBO As ItemDespesaBO In ItemDespesaBO
                    ' First ensure that the conn/tx is enlisted in this TransactionScope

                    If _ItemDespesaBO.FoiAtualizado() = True Then
                        ' Each item is given this class's BDados before saving, so every save in
                        ' the loop runs on the connection opened inside the scope.
                        _ItemDespesaBO.DefinirBDados(Me.BDados)
                        _ItemDespesaBO._salvar()
                    End If
                Next
                ' Complete is called once after the loop, so the transaction keeps either all the
                ' saved items or none of them.
                ts.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using has disposed the scope and closes the connection opened inside
            ' it; after an early permission failure, it closes the one opened for the check.
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-item save. Unlike the list overload, it does not consult FoiAtualizado, so the item
    ''' is saved even when unchanged, still inside its own RequiresNew transaction.
    ''' </summary>
    Public Sub Salvar(ByRef ItemDespesaBO As ItemDespesaBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()

            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' First ensure that the conn/tx is enlisted in this TransactionScope

                ItemDespesaBO.DefinirBDados(Me.BDados)
                ' If _salvar throws, Complete is skipped and the scope rolls the work back on
                ' disposal.
                ItemDespesaBO._salvar()
                ts.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Returns an empty ItemDespesaBO bound to this BDados after an "Alterar" permission check.
    ''' Finally still runs after the object is built, so the connection opened for the check is
    ''' closed before the caller receives it.
    ''' </summary>
    Public Function Novo() As ItemDespesaBO
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New ItemDespesaBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function
    ''' <summary>
    ''' Inserts one item on the connection opened here, with no TransactionScope, and returns the
    ''' Integer produced by _incluir.
    ''' </summary>
    Public Function Incluir(ByRef ItemDespesa As ItemDespesaBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ItemDespesa.DefinirBDados(Me.BDados)
            ' The Return sits inside Try, so Finally closes the connection after _incluir finishes
            ' and before the value reaches the caller.
            Return ItemDespesa._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function
    ''' <summary>
    ''' Updates one item through _alterar on the connection opened here, without a TransactionScope,
    ''' after an "Alterar" permission check.
    ''' </summary>
    Public Sub Alterar(ByRef ItemDespesa As ItemDespesaBO)
        Try

            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ItemDespesa.DefinirBDados(Me.BDados)
            ItemDespesa._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub
    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, inside one RequiresNew
    ''' transaction. A failure on any item skips ts.Complete, so the deletions already made in the
    ''' scope are rolled back. The permission connection is closed before the scope opens its own.
    ''' </summary>
    Public Overloads Sub Excluir(ByRef ItemDespesaBO As List(Of ItemDespesaBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()

            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' An empty list still opens a scope and completes it with no deletions.
                For Each _ItemDespesaBO As ItemDespesaBO In ItemDespesaBO
                    ' First ensure that the conn/tx is enlisted in this TransactionScope

                    _ItemDespesaBO.DefinirBDados(Me.BDados)
                    _ItemDespesaBO._excluir()
                Next
                ' Reached only when every _excluir in the loop has succeeded.
                ts.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub
    ''' <summary>
    ''' Single-item delete following the list overload's sequence: check permission on its own
    ''' connection, close it, then reopen inside a new transaction scope and commit with Complete.
    ''' </summary>
    Public Overloads Sub Excluir(ByRef ItemDespesaBO As ItemDespesaBO, Optional ByVal IcSincronizando As Boolean = False)
        Try

            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ItemDespesaBO.DefinirBDados(Me.BDados)
                ItemDespesaBO._excluir()
                ts.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Resolves the current user through Contexto with BDados, so it needs a connection the caller
    ''' has already opened. It then returns True for "Consultar", "Incluir", "Alterar", "Excluir"
    ''' and "Impremir" and throws ErroGenericoException for any other name. Callers in this class
    ''' pass only the first four names.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        ' Any exception from the user lookup propagates before the method name is examined.
        Dim usuarioAtual As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        Dim bolRetorno As Boolean = False
        Select Case dsMetodo
            Case "Consultar"
                bolRetorno = True
            Case "Incluir"
                bolRetorno = True
            Case "Alterar"
                bolRetorno = True
            Case "Excluir"
                bolRetorno = True
            Case "Impremir"
                bolRetorno = True
            ' The message repeats the requested name and tells the user to contact technical
            ' support.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return bolRetorno
    End Function
#End Region

    ''' <summary>
    ''' Returns the Integer that the DAL's _obeterNoItemDespesa produces for a person and expense
    ''' pair, opening and closing its own connection around that single call.
    ''' </summary>
    Public Function ObterNoItemDespesa(CdPessoaUsuaria As Integer, CdSeqDespesa As Integer) As Integer
        Dim dTRegistro As IItemDespesaDAL = FabricaDeDados.FabricarItemDespesaDAL
        Try
            Me.BDados.AbrirConexao()
            ' Finally still closes the connection after this Return, and also when the DAL throws,
            ' before the exception reaches the caller.
            Return dTRegistro._obeterNoItemDespesa(Me.BDados, CdPessoaUsuaria, CdSeqDespesa)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
End Class
