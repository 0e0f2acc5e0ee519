' Provides the business layer for expense headers and their items, accounts payable, bank accounts
' and general cash entries, and turns bank-statement lines into paid expenses. Public methods open
' the shared BancoDeDados, may check a permission flag through _acessoPermitido, and hand off to
' Friend methods. The Friend methods call a DAL object from FabricaDeDados and copy each reader
' row into a BO, turning NULL columns into 0, empty text, False or Nothing. Writes reopen the
' connection inside a RequiresNew TransactionScope and bind every BO to the same BancoDeDados with
' DefinirBDados. Friend methods never open or close the connection, so their callers must do that.
Imports BriviLio.Valor.Comum

''' <summary>
''' Holds one BancoDeDados and the user whose flags gate the expense-header operations. Every BO
''' this class builds, loads or saves is given that same BancoDeDados, so all of their work goes
''' through the connection this object opens and closes.
''' </summary>
Public Class DespesaBP
    ''' <summary>
    ''' Set once by a constructor and never replaced afterwards. It stays Nothing when the module
    ''' constructor receives a module value that its Select Case does not list.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Handed to Contexto._obterUsuario on each permission check, so the user's flags are loaded
    ''' again on every checked call rather than cached in this object.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' Always throws, so an instance can only be made by naming a module (public constructor) or by
    ''' passing in an existing BancoDeDados (Friend constructor).
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe DespesaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Creates a new BancoDeDados for the chosen module, passing the module through unchanged and
    ''' the same second argument in every case. A module value outside the twelve listed cases
    ''' matches no Case, which leaves _BDados as Nothing. The first later method that calls
    ''' BDados.AbrirConexao then fails with a NullReferenceException.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Agricultura
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Agricultura, "")
            Case Enumerador.ModuloSistema.Gestao
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Gestao, "")
            Case Enumerador.ModuloSistema.ControleDeCombustivel
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ControleDeCombustivel, "")
            Case Enumerador.ModuloSistema.Maquina
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Maquina, "")
            Case Enumerador.ModuloSistema.Confinamento
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Confinamento, "")
            Case Enumerador.ModuloSistema.LocadoraDeMaquinas
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.LocadoraDeMaquinas, "")
            Case Enumerador.ModuloSistema.ProdAvicola
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ProdAvicola, "")
            Case Enumerador.ModuloSistema.Irrigacao
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Irrigacao, "")
            Case Enumerador.ModuloSistema.Visitas
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Visitas, "")
            Case Enumerador.ModuloSistema.GestaoWeb
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.GestaoWeb, "")
            Case Enumerador.ModuloSistema.GestaoXamarin
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.GestaoXamarin, "")
            Case Enumerador.ModuloSistema.Fiscal
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Fiscal, "")
        End Select
        ' Assigned after the Select Case, so the user is stored even when no case matched.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados that belongs to another business object. Both objects then open, close
    ''' and bind their BOs through the same instance instead of creating a second one.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Every method after the constructors goes through this property rather than the field. BOs
    ''' receive the value it returns, so they all share the instance this object opens and closes.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Read by _acessoPermitido, which loads the user's permission flags from it on each check.
    ''' </summary>
    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#Region "Eventos"

    Public Event AndamentoDespesa(ByVal DsAndamento As String)

#End Region


#Region "Despesa"

    ''' <summary>
    ''' Returns every expense header that matches the filters, each as a BO bound to this
    ''' BancoDeDados, or an empty list when nothing matches. An omitted Integer filter arrives as 0,
    ''' an omitted Date filter as Date.MinValue (Nothing for a Date), and an omitted supplier name
    ''' as an empty string. All of them are forwarded unchanged, so DespesaDAO._consultar decides
    ''' how each default narrows the query. This method opens and closes the connection itself and
    ''' requires the Consultar flag.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdFornecedor As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal DtInclusaoInicial As Date = Nothing,
                              Optional ByVal DtInclusaoFinal As Date = Nothing, Optional ByVal DtLancamentoInicial As Date = Nothing, Optional ByVal DtLancamentoFinal As Date = Nothing,
                              Optional ByVal NmFornecedor As String = "", Optional ByVal NoDespesa As Integer = Nothing, Optional ByVal NoNota As Integer = Nothing, Optional ByVal CdSeqDespesa As Integer = Nothing) As List(Of DespesaBO)
        ' A new DAL object is fabricated on each call; this class keeps no DAL instance between
        ' calls.
        Dim DespesaDAO As IDespesaDAL = FabricaDeDados.FabricarDespesaDAL()
        Dim drDespesa As Data.Common.DbDataReader = Nothing
        Dim ListDespesaBO As New List(Of DespesaBO)
        Dim DespesaBO As DespesaBO
        Try
            ' Opened before the permission check because _acessoPermitido loads the user through
            ' this same BancoDeDados.
            Me.BDados.AbrirConexao()

            ' Throws before any query runs. The Finally still closes the connection, and the
            ' reader is still Nothing, so its Close is skipped.
            If (_acessoPermitido("Consultar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Arguments are passed by position in the order the parameters are declared above. The
            ' reader stays open through the whole loop and is closed only in the Finally.
            drDespesa = DespesaDAO._consultar(Me.BDados, CdFornecedor, CdPessoaUsuaria, DtInclusaoInicial, DtInclusaoFinal, DtLancamentoInicial, DtLancamentoFinal, NmFornecedor, NoDespesa, NoNota, CdSeqDespesa)

            ' Builds one BO per row, in the order the reader returns them. Duplicate rows in the
            ' result become duplicate BOs, because nothing here filters them.
            Do While drDespesa.Read
                ' Each BO receives this BancoDeDados when it is constructed, so later saves or
                ' deletes on it go through the same instance without calling DefinirBDados.
                DespesaBO = New DespesaBO(Me.BDados)
                With DespesaBO
                    ' Each column is tested for DBNull before it is copied, and a NULL Cd_Despesa
                    ' becomes 0. A returned BO with CdDespesa 0 therefore cannot be told apart
                    ' from a row that stored 0. The copy converts the reader's Object value to the
                    ' property type at run time, so a value that cannot convert throws
                    ' InvalidCastException and ends the whole call.
                    If ((drDespesa("Cd_Despesa") Is DBNull.Value) = False) Then
                        .CdDespesa = drDespesa("Cd_Despesa")
                    Else
                        .CdDespesa = 0
                    End If
                    If ((drDespesa("Cd_Fornecedor") Is DBNull.Value) = False) Then
                        .CdFornecedor = drDespesa("Cd_Fornecedor")
                    Else
                        .CdFornecedor = 0
                    End If
                    If ((drDespesa("Cd_PessoaUsuaria") Is DBNull.Value) = False) Then
                        .CdPessoaUsuaria = drDespesa("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If ((drDespesa("Cd_SeqDespesa") Is DBNull.Value) = False) Then
                        .CdSeqDespesa = drDespesa("Cd_SeqDespesa")
                    Else
                        .CdSeqDespesa = 0
                    End If
                    If ((drDespesa("Ds_Despesa") Is DBNull.Value) = False) Then
                        .DsDespesa = drDespesa("Ds_Despesa")
                    Else
                        .DsDespesa = String.Empty
                    End If
                    ' A NULL date becomes Nothing, which for a Date property is Date.MinValue (1
                    ' January of year 1). That is the same value the optional date filters default
                    ' to.
                    If ((drDespesa("Dt_Inclusao") Is DBNull.Value) = False) Then
                        .DtInclusao = drDespesa("Dt_Inclusao")
                    Else
                        .DtInclusao = Nothing
                    End If
                    If ((drDespesa("Dt_Lancamento") Is DBNull.Value) = False) Then
                        .DtLancamento = drDespesa("Dt_Lancamento")
                    Else
                        .DtLancamento = Nothing
                    End If
                    ' A NULL flag becomes False, so a NULL column and a stored false look the same
                    ' on the BO.
                    If ((drDespesa("Ic_LancamentoFeitoPeloSistema") Is DBNull.Value) = False) Then
                        .IcLancamentoFeitoPeloSistema = drDespesa("Ic_LancamentoFeitoPeloSistema")
                    Else
                        .IcLancamentoFeitoPeloSistema = False
                    End If
                    If ((drDespesa("Ic_Sincronizado") Is DBNull.Value) = False) Then
                        .IcSincronizado = drDespesa("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If ((drDespesa("No_Despesa") Is DBNull.Value) = False) Then
                        .NoDespesa = drDespesa("No_Despesa")
                    Else
                        .NoDespesa = 0
                    End If
                    If ((drDespesa("No_Nota") Is DBNull.Value) = False) Then
                        .NoNota = drDespesa("No_Nota")
                    Else
                        .NoNota = 0
                    End If
                    If ((drDespesa("No_TipoDespesa") Is DBNull.Value) = False) Then
                        .NoTipoDespesa = drDespesa("No_TipoDespesa")
                    Else
                        .NoTipoDespesa = 0
                    End If
                    ' A NULL total becomes 0.00. The literal is a Double and is converted to the
                    ' property's type when it is assigned.
                    If ((drDespesa("Vl_Total") Is DBNull.Value) = False) Then
                        .VlTotal = drDespesa("Vl_Total")
                    Else
                        .VlTotal = 0.00
                    End If
                    ' The name columns for supplier and document type are read straight from the
                    ' result set, next to their codes. A NULL name becomes an empty string rather
                    ' than Nothing, so callers can use it without a null test.
                    If ((drDespesa("Nm_Fornecedor") Is DBNull.Value) = False) Then
                        .NmFornecedor = drDespesa("Nm_Fornecedor")
                    Else
                        .NmFornecedor = String.Empty
                    End If
                    If ((drDespesa("Cd_TipoDocumentoDespesa") Is DBNull.Value) = False) Then
                        .CdTipoDocumentoDespesa = drDespesa("Cd_TipoDocumentoDespesa")
                    Else
                        .CdTipoDocumentoDespesa = 0
                    End If
                    If ((drDespesa("Nm_TipoDocumentoDespesa") Is DBNull.Value) = False) Then
                        .NmTipoDocumentoDespesa = drDespesa("Nm_TipoDocumentoDespesa")
                    Else
                        .NmTipoDocumentoDespesa = String.Empty
                    End If
                    If ((drDespesa("Dt_Pagamento") Is DBNull.Value) = False) Then
                        .DtPagamento = drDespesa("Dt_Pagamento")
                    Else
                        .DtPagamento = Nothing
                    End If

                    ' The checksum is copied like any other column, and a NULL becomes 0.
                    If ((drDespesa("No_CheckSum") Is DBNull.Value) = False) Then
                        .NoCheckSum = drDespesa("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ' Added only after every column has been mapped, so an exception in the middle of
                ' a row never leaves a half-filled BO in the list. That exception leaves the
                ' method, and the list is lost with it.
                ListDespesaBO.Add(DespesaBO)

            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection first and the reader second. Both steps run whether the loop
            ' finished normally or threw.
            Me.BDados.FecharConexao()
            If drDespesa IsNot Nothing Then
                drDespesa.Close()
            End If
        End Try
        ' Returned after the Finally has run, so the connection is already closed when the caller
        ' receives the BOs.
        Return ListDespesaBO
    End Function
    ''' <summary>
    ''' Loads at most one expense by user code and expense number and returns Nothing when the
    ''' reader has no row. If several rows match, only the first is read. This method opens and
    ''' closes the connection itself and requires the Consultar flag.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer,
                          ByRef NoDespesa As Integer) As DespesaBO
        ' Comparing an Integer with Nothing compares it with 0, and And evaluates both sides. This
        ' throws only when both keys are 0, so (0, 15) or (7, 0) both go on to the query.
        If CdPessoaUsuaria = Nothing And NoDespesa = Nothing Then
            Throw New Exception("Erro na consulta da Despesa, não foi informado o código para pesquisa")
        End If
        Dim despesaDAO As IDespesaDAL = FabricaDeDados.FabricarDespesaDAL()
        Dim drDespesa As Data.Common.DbDataReader
        Dim despesaBO As DespesaBO = Nothing
        Try
            Me.BDados.AbrirConexao()

            If (_acessoPermitido("Consultar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Both keys are forwarded as given, so a zero key is not rejected here as long as the
            ' other key is nonzero.
            drDespesa = despesaDAO._obter(Me.BDados, CdPessoaUsuaria, NoDespesa)
            ' An If rather than a loop, so a second matching row, if there is one, is never read.
            If drDespesa.Read Then
                ' Filled as a local and assigned to the return value only after all columns are
                ' mapped. A failure in the middle of the row therefore never hands back a partial
                ' BO.
                Dim resDespesa As New DespesaBO(Me.BDados)
                With resDespesa
                    ' Same columns and the same NULL defaults as Consultar. A new or renamed
                    ' column needs the same change in Consultar, Obter, _consultar and _obter,
                    ' because each of them maps the row separately.
                    If ((drDespesa("Cd_Despesa") Is DBNull.Value) = False) Then
                        .CdDespesa = drDespesa("Cd_Despesa")
                    Else
                        .CdDespesa = 0
                    End If
                    If ((drDespesa("Cd_Fornecedor") Is DBNull.Value) = False) Then
                        .CdFornecedor = drDespesa("Cd_Fornecedor")
                    Else
                        .CdFornecedor = 0
                    End If
                    If ((drDespesa("Cd_PessoaUsuaria") Is DBNull.Value) = False) Then
                        .CdPessoaUsuaria = drDespesa("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If ((drDespesa("Cd_SeqDespesa") Is DBNull.Value) = False) Then
                        .CdSeqDespesa = drDespesa("Cd_SeqDespesa")
                    Else
                        .CdSeqDespesa = 0
                    End If
                    If ((drDespesa("Ds_Despesa") Is DBNull.Value) = False) Then
                        .DsDespesa = drDespesa("Ds_Despesa")
                    Else
                        .DsDespesa = String.Empty
                    End If
                    If ((drDespesa("Dt_Inclusao") Is DBNull.Value) = False) Then
                        .DtInclusao = drDespesa("Dt_Inclusao")
                    Else
                        .DtInclusao = Nothing
                    End If
                    If ((drDespesa("Dt_Lancamento") Is DBNull.Value) = False) Then
                        .DtLancamento = drDespesa("Dt_Lancamento")
                    Else
                        .DtLancamento = Nothing
                    End If
                    If ((drDespesa("Ic_LancamentoFeitoPeloSistema") Is DBNull.Value) = False) Then
                        .IcLancamentoFeitoPeloSistema = drDespesa("Ic_LancamentoFeitoPeloSistema")
                    Else
                        .IcLancamentoFeitoPeloSistema = False
                    End If
                    If ((drDespesa("Ic_Sincronizado") Is DBNull.Value) = False) Then
                        .IcSincronizado = drDespesa("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If ((drDespesa("No_Despesa") Is DBNull.Value) = False) Then
                        .NoDespesa = drDespesa("No_Despesa")
                    Else
                        .NoDespesa = 0
                    End If
                    If ((drDespesa("No_Nota") Is DBNull.Value) = False) Then
                        .NoNota = drDespesa("No_Nota")
                    Else
                        .NoNota = 0
                    End If
                    If ((drDespesa("No_TipoDespesa") Is DBNull.Value) = False) Then
                        .NoTipoDespesa = drDespesa("No_TipoDespesa")
                    Else
                        .NoTipoDespesa = 0
                    End If
                    If ((drDespesa("Vl_Total") Is DBNull.Value) = False) Then
                        .VlTotal = drDespesa("Vl_Total")
                    Else
                        .VlTotal = 0.00
                    End If
                    If ((drDespesa("Nm_Fornecedor") Is DBNull.Value) = False) Then
                        .NmFornecedor = drDespesa("Nm_Fornecedor")
                    Else
                        .NmFornecedor = String.Empty
                    End If
                    If ((drDespesa("Cd_TipoDocumentoDespesa") Is DBNull.Value) = False) Then
                        .CdTipoDocumentoDespesa = drDespesa("Cd_TipoDocumentoDespesa")
                    Else
                        .CdTipoDocumentoDespesa = 0
                    End If
                    If ((drDespesa("Nm_TipoDocumentoDespesa") Is DBNull.Value) = False) Then
                        .NmTipoDocumentoDespesa = drDespesa("Nm_TipoDocumentoDespesa")
                    Else
                        .NmTipoDocumentoDespesa = String.Empty
                    End If
                    If ((drDespesa("Dt_Pagamento") Is DBNull.Value) = False) Then
                        .DtPagamento = drDespesa("Dt_Pagamento")
                    Else
                        .DtPagamento = Nothing
                    End If
                    If ((drDespesa("No_CheckSum") Is DBNull.Value) = False) Then
                        .NoCheckSum = drDespesa("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                despesaBO = resDespesa
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Same order as in Consultar: the connection is closed first, then the reader.
            Me.BDados.FecharConexao()
            If drDespesa IsNot Nothing Then
                drDespesa.Close()
            End If
        End Try
        Return despesaBO
    End Function
    ''' <summary>
    ''' Same query and mapping as Consultar, for use inside a caller's unit of work. It checks the
    ''' Consultar flag but never opens or closes the connection, so BDados must already be open. Any
    ''' transaction scope the caller holds stays in charge of commit and rollback.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdFornecedor As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal DtInclusaoInicial As Date = Nothing,
                             Optional ByVal DtInclusaoFinal As Date = Nothing, Optional ByVal DtLancamentoInicial As Date = Nothing, Optional ByVal DtLancamentoFinal As Date = Nothing,
                             Optional ByVal NmFornecedor As String = "", Optional ByVal NoDespesa As Integer = Nothing, Optional ByVal NoNota As Integer = Nothing, Optional ByVal CdSeqDespesa As Integer = Nothing) As List(Of DespesaBO)
        Dim DespesaDAO As IDespesaDAL = FabricaDeDados.FabricarDespesaDAL()
        Dim drDespesa As Data.Common.DbDataReader = Nothing
        Dim ListDespesaBO As New List(Of DespesaBO)
        Dim DespesaBO As DespesaBO
        Try

            ' The permission lookup runs on the connection the caller has already opened.
            If (_acessoPermitido("Consultar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Same positional argument order as Consultar; omitted filters keep the same 0,
            ' Date.MinValue and empty-string defaults.
            drDespesa = DespesaDAO._consultar(Me.BDados, CdFornecedor, CdPessoaUsuaria, DtInclusaoInicial, DtInclusaoFinal, DtLancamentoInicial, DtLancamentoFinal, NmFornecedor, NoDespesa, NoNota, CdSeqDespesa)

            Do While drDespesa.Read
                DespesaBO = New DespesaBO(Me.BDados)
                With DespesaBO
                    If ((drDespesa("Cd_Despesa") Is DBNull.Value) = False) Then
                        .CdDespesa = drDespesa("Cd_Despesa")
                    Else
                        .CdDespesa = 0
                    End If
                    If ((drDespesa("Cd_Fornecedor") Is DBNull.Value) = False) Then
                        .CdFornecedor = drDespesa("Cd_Fornecedor")
                    Else
                        .CdFornecedor = 0
                    End If
                    If ((drDespesa("Cd_PessoaUsuaria") Is DBNull.Value) = False) Then
                        .CdPessoaUsuaria = drDespesa("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If ((drDespesa("Cd_SeqDespesa") Is DBNull.Value) = False) Then
                        .CdSeqDespesa = drDespesa("Cd_SeqDespesa")
                    Else
                        .CdSeqDespesa = 0
                    End If
                    If ((drDespesa("Ds_Despesa") Is DBNull.Value) = False) Then
                        .DsDespesa = drDespesa("Ds_Despesa")
                    Else
                        .DsDespesa = String.Empty
                    End If
                    If ((drDespesa("Dt_Inclusao") Is DBNull.Value) = False) Then
                        .DtInclusao = drDespesa("Dt_Inclusao")
                    Else
                        .DtInclusao = Nothing
                    End If
                    If ((drDespesa("Dt_Lancamento") Is DBNull.Value) = False) Then
                        .DtLancamento = drDespesa("Dt_Lancamento")
                    Else
                        .DtLancamento = Nothing
                    End If
                    If ((drDespesa("Ic_LancamentoFeitoPeloSistema") Is DBNull.Value) = False) Then
                        .IcLancamentoFeitoPeloSistema = drDespesa("Ic_LancamentoFeitoPeloSistema")
                    Else
                        .IcLancamentoFeitoPeloSistema = False
                    End If
                    If ((drDespesa("Ic_Sincronizado") Is DBNull.Value) = False) Then
                        .IcSincronizado = drDespesa("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If ((drDespesa("No_Despesa") Is DBNull.Value) = False) Then
                        .NoDespesa = drDespesa("No_Despesa")
                    Else
                        .NoDespesa = 0
                    End If
                    If ((drDespesa("No_Nota") Is DBNull.Value) = False) Then
                        .NoNota = drDespesa("No_Nota")
                    Else
                        .NoNota = 0
                    End If
                    If ((drDespesa("No_TipoDespesa") Is DBNull.Value) = False) Then
                        .NoTipoDespesa = drDespesa("No_TipoDespesa")
                    Else
                        .NoTipoDespesa = 0
                    End If
                    If ((drDespesa("Vl_Total") Is DBNull.Value) = False) Then
                        .VlTotal = drDespesa("Vl_Total")
                    Else
                        .VlTotal = 0.00
                    End If
                    If ((drDespesa("Nm_Fornecedor") Is DBNull.Value) = False) Then
                        .NmFornecedor = drDespesa("Nm_Fornecedor")
                    Else
                        .NmFornecedor = String.Empty
                    End If
                    If ((drDespesa("Cd_TipoDocumentoDespesa") Is DBNull.Value) = False) Then
                        .CdTipoDocumentoDespesa = drDespesa("Cd_TipoDocumentoDespesa")
                    Else
                        .CdTipoDocumentoDespesa = 0
                    End If
                    If ((drDespesa("Nm_TipoDocumentoDespesa") Is DBNull.Value) = False) Then
                        .NmTipoDocumentoDespesa = drDespesa("Nm_TipoDocumentoDespesa")
                    Else
                        .NmTipoDocumentoDespesa = String.Empty
                    End If
                    If ((drDespesa("Dt_Pagamento") Is DBNull.Value) = False) Then
                        .DtPagamento = drDespesa("Dt_Pagamento")
                    Else
                        .DtPagamento = Nothing
                    End If


                    If ((drDespesa("No_CheckSum") Is DBNull.Value) = False) Then
                        .NoCheckSum = drDespesa("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ListDespesaBO.Add(DespesaBO)

            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection is left open as the caller had it.
            If drDespesa IsNot Nothing Then
                drDespesa.Close()
            End If

        End Try
        Return ListDespesaBO
    End Function
    ''' <summary>
    ''' Friend counterpart of Obter, with the same key rule and the same first-row-only read. It
    ''' does no connection handling, so it can run on a connection or transaction the caller has
    ''' already opened.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer,
                        ByRef NoDespesa As Integer) As DespesaBO
        ' Same rule as Obter: the call is rejected only when both keys are 0.
        If CdPessoaUsuaria = Nothing And NoDespesa = Nothing Then
            Throw New Exception("Erro na consulta da Despesa, não foi informado o código para pesquisa")
        End If


        Dim despesaDAO As IDespesaDAL = FabricaDeDados.FabricarDespesaDAL()
        Dim drDespesa As Data.Common.DbDataReader
        Dim despesaBO As DespesaBO = Nothing


        Try

            If (_acessoPermitido("Consultar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drDespesa = despesaDAO._obter(Me.BDados, CdPessoaUsuaria, NoDespesa)
            If drDespesa.Read Then
                Dim resDespesa As New DespesaBO(Me.BDados)
                With resDespesa
                    If ((drDespesa("Cd_Despesa") Is DBNull.Value) = False) Then
                        .CdDespesa = drDespesa("Cd_Despesa")
                    Else
                        .CdDespesa = 0
                    End If
                    If ((drDespesa("Cd_Fornecedor") Is DBNull.Value) = False) Then
                        .CdFornecedor = drDespesa("Cd_Fornecedor")
                    Else
                        .CdFornecedor = 0
                    End If
                    If ((drDespesa("Cd_PessoaUsuaria") Is DBNull.Value) = False) Then
                        .CdPessoaUsuaria = drDespesa("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If ((drDespesa("Cd_SeqDespesa") Is DBNull.Value) = False) Then
                        .CdSeqDespesa = drDespesa("Cd_SeqDespesa")
                    Else
                        .CdSeqDespesa = 0
                    End If
                    If ((drDespesa("Ds_Despesa") Is DBNull.Value) = False) Then
                        .DsDespesa = drDespesa("Ds_Despesa")
                    Else
                        .DsDespesa = String.Empty
                    End If
                    If ((drDespesa("Dt_Inclusao") Is DBNull.Value) = False) Then
                        .DtInclusao = drDespesa("Dt_Inclusao")
                    Else
                        .DtInclusao = Nothing
                    End If
                    If ((drDespesa("Dt_Lancamento") Is DBNull.Value) = False) Then
                        .DtLancamento = drDespesa("Dt_Lancamento")
                    Else
                        .DtLancamento = Nothing
                    End If
                    If ((drDespesa("Ic_LancamentoFeitoPeloSistema") Is DBNull.Value) = False) Then
                        .IcLancamentoFeitoPeloSistema = drDespesa("Ic_LancamentoFeitoPeloSistema")
                    Else
                        .IcLancamentoFeitoPeloSistema = False
                    End If
                    If ((drDespesa("Ic_Sincronizado") Is DBNull.Value) = False) Then
                        .IcSincronizado = drDespesa("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If ((drDespesa("No_Despesa") Is DBNull.Value) = False) Then
                        .NoDespesa = drDespesa("No_Despesa")
                    Else
                        .NoDespesa = 0
                    End If
                    If ((drDespesa("No_Nota") Is DBNull.Value) = False) Then
                        .NoNota = drDespesa("No_Nota")
                    Else
                        .NoNota = 0
                    End If
                    If ((drDespesa("No_TipoDespesa") Is DBNull.Value) = False) Then
                        .NoTipoDespesa = drDespesa("No_TipoDespesa")
                    Else
                        .NoTipoDespesa = 0
                    End If
                    If ((drDespesa("Vl_Total") Is DBNull.Value) = False) Then
                        .VlTotal = drDespesa("Vl_Total")
                    Else
                        .VlTotal = 0.00
                    End If
                    If ((drDespesa("Nm_Fornecedor") Is DBNull.Value) = False) Then
                        .NmFornecedor = drDespesa("Nm_Fornecedor")
                    Else
                        .NmFornecedor = String.Empty
                    End If
                    If ((drDespesa("Cd_TipoDocumentoDespesa") Is DBNull.Value) = False) Then
                        .CdTipoDocumentoDespesa = drDespesa("Cd_TipoDocumentoDespesa")
                    Else
                        .CdTipoDocumentoDespesa = 0
                    End If
                    If ((drDespesa("Nm_TipoDocumentoDespesa") Is DBNull.Value) = False) Then
                        .NmTipoDocumentoDespesa = drDespesa("Nm_TipoDocumentoDespesa")
                    Else
                        .NmTipoDocumentoDespesa = String.Empty
                    End If
                    If ((drDespesa("Dt_Pagamento") Is DBNull.Value) = False) Then
                        .DtPagamento = drDespesa("Dt_Pagamento")
                    Else
                        .DtPagamento = Nothing
                    End If
                    If ((drDespesa("No_CheckSum") Is DBNull.Value) = False) Then
                        .NoCheckSum = drDespesa("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                despesaBO = resDespesa
            End If
        Catch ex As Exception
            Throw ex
        Finally

            ' The reader variable starts as Nothing. If _obter throws before returning a reader,
            ' this check skips Close.
            If drDespesa IsNot Nothing Then
                drDespesa.Close()
            End If
        End Try
        Return despesaBO
    End Function

    ''' <summary>
    ''' Saves, in one transaction, only the list items whose FoiAtualizado is true; untouched items
    ''' get no call at all. Requires the Alterar flag. If any _salvar throws, TS.Complete is never
    ''' reached, and disposing the scope rolls back every save already made in this call.
    ''' </summary>
    Public Sub Salvar(ByRef DespesaBO As List(Of DespesaBO))
        Try
            ' This first opening serves only the permission lookup.
            Me.BDados.AbrirConexao()

            If (_acessoPermitido("Alterar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closed before the scope starts, so the saves run on a connection opened after the
            ' ambient transaction exists. The permission lookup stays outside that transaction.
            Me.BDados.FecharConexao()

            ' RequiresNew starts a transaction of its own even when the caller is already inside
            ' one. This commit or rollback is therefore independent of any outer scope.
            Using TS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each AuxDespesaBO In DespesaBO
                    If AuxDespesaBO.FoiAtualizado Then
                        ' Binding each BO to this BancoDeDados puts its save on the connection
                        ' opened inside the scope, even when the BO was built or loaded by another
                        ' business object.
                        AuxDespesaBO.DefinirBDados(Me.BDados)
                        AuxDespesaBO._salvar()
                    End If
                Next

                ' Marks the scope to commit when the Using block ends. Without this call, disposal
                ' rolls back.
                TS.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope has been disposed, on success or failure, and closes the
            ' connection opened inside the scope.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object form of Salvar. It checks the Alterar flag and then saves in its own
    ''' RequiresNew transaction. Unlike the list overload, it saves without testing FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef DespesaBO As DespesaBO)
        Try
            Me.BDados.AbrirConexao()

            If (_acessoPermitido("Alterar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closed so that the reopening inside the scope happens while the new transaction is
            ' ambient.
            Me.BDados.FecharConexao()

            Using TS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' Binding comes after the reopening, so _salvar runs on the connection opened
                ' inside the scope.
                DespesaBO.DefinirBDados(Me.BDados)
                DespesaBO._salvar()

                TS.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Checks the Incluir flag and returns an empty BO bound to this BancoDeDados; nothing is
    ''' written to the database. The connection is closed in the Finally before the caller gets the
    ''' BO, so the BO is stored later through Incluir or Salvar, which open it again.
    ''' </summary>
    Public Function Novo() As DespesaBO
        Try
            Me.BDados.AbrirConexao()

            If (_acessoPermitido("Incluir") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If


            ' Returning inside the Try does not skip the Finally; the connection is closed before
            ' the value leaves the method.
            Return New DespesaBO(Me.BDados)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one expense after the Incluir check and returns the Integer that the BO's _incluir
    ''' returns. No TransactionScope is created here, so the insert runs on a plain open connection,
    ''' or inside an ambient transaction the caller already has.
    ''' </summary>
    Public Function Incluir(ByRef Despesa As DespesaBO) As Integer
        Try
            Me.BDados.AbrirConexao()

            If (_acessoPermitido("Incluir") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' Binding first makes _incluir use the connection that was just opened.
            Despesa.DefinirBDados(Me.BDados)
            Return Despesa._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one expense after the Alterar check, on the open connection. Unlike Salvar, it does
    ''' not create a TransactionScope of its own.
    ''' </summary>
    Public Sub Alterar(ByRef Despesa As DespesaBO)
        Try
            Me.BDados.AbrirConexao()

            If (_acessoPermitido("Alterar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Bound to this BancoDeDados so that _alterar runs on the connection opened above.
            Despesa.DefinirBDados(Me.BDados)
            Despesa._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every expense in the list inside one RequiresNew transaction after the Excluir
    ''' check, so any failure rolls back all of the deletes. Each object's _excluir is the only call
    ''' made per item; unlike the single-object overload, this loop does not call
    ''' _excluirItemDespesa first.
    ''' </summary>
    Public Sub Excluir(ByRef DespesaBO As List(Of DespesaBO),
                       Optional IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            If (_acessoPermitido("Excluir") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Closed before the scope so the deletes run on a connection opened while the
            ' transaction is ambient.
            Me.BDados.FecharConexao()

            Using TS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()


                For Each AuxDespesaBO In DespesaBO
                    AuxDespesaBO.DefinirBDados(Me.BDados)

                    ' No FoiAtualizado test here, unlike Salvar: every listed BO is deleted.
                    AuxDespesaBO._excluir()

                Next


                TS.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub
    ''' <summary>
    ''' Deletes one expense and its items together, items first and then the header, in one
    ''' RequiresNew transaction. A failure in either step undoes both.
    ''' </summary>
    Public Sub Excluir(ByRef DespesaBO As DespesaBO,
                       Optional IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            If (_acessoPermitido("Excluir") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using TS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                ' Items go first. The header's CdPessoaUsuaria and CdSeqDespesa select which items
                ' _excluirItemDespesa loads and deletes, so both must be set on the BO before this
                ' method is called.
                Call Me._excluirItemDespesa(DespesaBO.CdPessoaUsuaria, DespesaBO.CdSeqDespesa)

                ' The header is bound only at this point; the item deletion above used this
                ' object's BancoDeDados directly.
                DespesaBO.DefinirBDados(Me.BDados)
                DespesaBO._excluir()


                TS.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Maps an operation name to one of the user's expense permission flags. Consultar, Incluir,
    ''' Alterar and Excluir are granted only when the matching flag equals the string "1".
    ''' "Impremir" is always granted, and any other name throws instead of returning False. The user
    ''' is reloaded through Contexto on every call using this object's BancoDeDados, so the
    ''' connection must already be open.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim retorno As Boolean = False
        ' Loaded on each call, so a change to the user's flags takes effect on the next checked
        ' call without rebuilding this object.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        Select Case dsMetodo
            Case "Consultar"
                ' Only the exact string "1" grants access; values such as "0", " 1" or Nothing all
                ' deny it.
                retorno = (UsuarioBO.FlMDespesasC = "1")
            Case "Incluir"
                retorno = (UsuarioBO.FlMDespesasI = "1")
            Case "Alterar"
                retorno = (UsuarioBO.FlMDespesasA = "1")
            Case "Excluir"
                retorno = (UsuarioBO.FlMDespesasE = "1")
            ' Granted without consulting any flag of the user.
            Case "Impremir"
                retorno = True
            Case Else
                ' An unknown operation name throws rather than being denied quietly, so a caller
                ' passing an unexpected name sees an exception that carries that name.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

        Return retorno

    End Function

#End Region

#Region "ItemDespesa"

    ''' <summary>
    ''' Re-saves every item already stored for the expense identified by CdPessoaUsuaria and
    ''' CdSeqDespesa, all in one RequiresNew transaction. An expense with no items commits an empty
    ''' transaction.
    ''' </summary>
    Public Sub SalvarItemDespesa(CdPessoaUsuaria As Integer, CdSeqDespesa As Integer)

        Dim listItemDespesa As New List(Of ItemDespesaBO)
        Try
            ' The connection is opened only inside the scope, so the load and all the saves share
            ' it and the transaction.
            Using TS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                ' Loads the items and then saves each one. If any save throws, Complete is skipped
                ' and every save made in this call is rolled back.
                Call Me._salvarItemDespesa(CdPessoaUsuaria, CdSeqDespesa)

                TS.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Writes one item identified by CdPessoaUsuaria, CdSeqDespesa and NoItemDespesa, with the
    ''' given management account, complementary history, amount and result-centre codes. It runs in
    ''' its own RequiresNew transaction. The BO's _salvar decides whether the row is inserted or
    ''' updated.
    ''' </summary>
    Public Sub SalvarItemDespesa(CdPessoaUsuaria As Integer, CdSeqDespesa As Integer, NoItemDespesa As Integer, CdContaGerencial As Integer, NmHistoricoComplementar As String, VlLancamento As Decimal, CdCentroDeResultado As Integer)
        Try
            Using TS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                ' The returned BO is not passed back to the caller of this public method.
                Call Me._salvarItemDespesa(CdPessoaUsuaria, CdSeqDespesa, NoItemDespesa, CdContaGerencial, NmHistoricoComplementar, VlLancamento, CdCentroDeResultado)

                TS.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item of one expense in one transaction. An expense with no items makes this a
    ''' no-op that still commits.
    ''' </summary>
    Public Sub ExcluirItemDespesa(CdPessoaUsuaria As Integer, CdSeqDespesa As Integer)
        Try
            Using TS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                ' Runs the same list-and-delete path that Excluir uses for a single expense, but
                ' without the header delete and without a permission check of its own.
                Call Me._excluirItemDespesa(CdPessoaUsuaria, CdSeqDespesa)

                TS.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes a single item by its three-part key in its own transaction.
    ''' </summary>
    Public Sub ExcluirItemDespesa(CdPessoaUsuaria As Integer, CdSeqDespesa As Integer, NoItemDespesa As Integer)
        Try
            Using TS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                Call Me._excluirItemDespesa(CdPessoaUsuaria, CdSeqDespesa, NoItemDespesa)

                TS.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the connection around _obterItemDespesa and returns its result, which is Nothing when
    ''' no row matches. The connection is closed before the BO is returned.
    ''' </summary>
    Public Function ObterItemDespesa(CdPessoaUsuaria As Integer, CdSeqDespesa As Integer, NoItemDespesa As Integer) As ItemDespesaBO
        Dim ItemDespesaBO As ItemDespesaBO

        Try
            Me.BDados.AbrirConexao()

            ItemDespesaBO = Me._obterItemDespesa(CdPessoaUsuaria, CdSeqDespesa, NoItemDespesa)


        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
        Return ItemDespesaBO

    End Function
    ''' <summary>
    ''' Returns all items of one expense, or an empty list when there are none. Any failure inside
    ''' propagates only after the Finally has closed the connection.
    ''' </summary>
    Public Function ConsultarItemDespesa(CdPessoaUsuaria As Integer, CdSeqDespesa As Integer) As List(Of ItemDespesaBO)
        Dim ListItemDespesaBO As List(Of ItemDespesaBO)

        Try
            Me.BDados.AbrirConexao()

            ListItemDespesaBO = Me._consultarItemDespesa(CdPessoaUsuaria, CdSeqDespesa)


        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
        Return ListItemDespesaBO
    End Function
    ''' <summary>
    ''' Loads the expense's items with _consultarItemDespesa and calls _salvar on each of them as
    ''' loaded, without changing any property. Requires an open connection.
    ''' </summary>
    Friend Sub _salvarItemDespesa(CdPessoaUsuaria As Integer, CdSeqDespesa As Integer)
        Dim listItemDespesaBO As List(Of ItemDespesaBO) = Me._consultarItemDespesa(CdPessoaUsuaria, CdSeqDespesa)

        For Each itemDespesaBO In listItemDespesaBO
            With itemDespesaBO
                ' _consultarItemDespesa already built each BO with this BancoDeDados; binding it
                ' again keeps the save on the same instance either way.
                .DefinirBDados(Me.BDados)
                ._salvar()
            End With
        Next
    End Sub

    ''' <summary>
    ''' Builds a BO with the three key parts, calls _consultar, then overwrites four fields and
    ''' saves; the saved BO is returned. _consultar runs while only the keys are set and the four
    ''' fields are assigned after it. The caller's values are therefore the ones in place when
    ''' _salvar runs.
    ''' </summary>
    Friend Function _salvarItemDespesa(CdPessoaUsuaria As Integer, CdSeqDespesa As Integer, NoItemDespesa As Integer, CdContaGerencial As Integer, NmHistoricoComplementar As String, VlLancamento As Decimal, CdCentroDeResultado As Integer) As ItemDespesaBO
        Dim ItemDespesaBO As New ItemDespesaBO(Me.BDados)

        With ItemDespesaBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdSeqDespesa = CdSeqDespesa
            .NoItemDespesa = NoItemDespesa
            ' Called after all three key parts are set, because those are the only properties
            ' assigned at this point.
            ._consultar()

            ' Fields not assigned after this point keep whatever values they hold once _consultar
            ' has run.
            .CdContaGerencial = CdContaGerencial
            .NmHistoricoComplementar = NmHistoricoComplementar
            .VlLancamento = VlLancamento
            .CdCentroDeResultado = CdCentroDeResultado

            ._salvar()
        End With

        Return ItemDespesaBO
    End Function
    ''' <summary>
    ''' Loads the single item by its key with _consultar and then deletes it through _excluir. The
    ''' BO was built with this BancoDeDados, so no DefinirBDados call is needed.
    ''' </summary>
    Friend Sub _excluirItemDespesa(CdPessoaUsuaria As Integer, CdSeqDespesa As Integer, NoItemDespesa As Integer)

        Dim ItemDespesaBO As New ItemDespesaBO(Me.BDados)

        With ItemDespesaBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdSeqDespesa = CdSeqDespesa
            .NoItemDespesa = NoItemDespesa
            ' Runs before _excluir so that the BO's state after the load is what the delete works
            ' from.
            ._consultar()

            ._excluir()
        End With


    End Sub

    ''' <summary>
    ''' Deletes every item that _consultarItemDespesa returns for the expense, one at a time. The
    ''' whole list is read and its reader closed before the first delete runs, so no reader is open
    ''' while rows are being removed.
    ''' </summary>
    Friend Sub _excluirItemDespesa(CdPessoaUsuaria As Integer, CdSeqDespesa As Integer)
        Dim listItemDespesaBO As List(Of ItemDespesaBO) = Me._consultarItemDespesa(CdPessoaUsuaria, CdSeqDespesa)

        For Each itemDespesaBO In listItemDespesaBO
            With itemDespesaBO
                .DefinirBDados(Me.BDados)
                ' _consultar is called on each BO right before its _excluir, the same sequence as
                ' the single-item path.
                ._consultar()
                ._excluir()
            End With
        Next
    End Sub

    ''' <summary>
    ''' Reads one item by its three-part key and returns Nothing when no row matches. Only the first
    ''' row is read. Requires an open connection.
    ''' </summary>
    Friend Function _obterItemDespesa(CdPessoaUsuaria As Integer, CdSeqDespesa As Integer, NoItemDespesa As Integer) As ItemDespesaBO
        ' Throws only when all three key parts are 0. For example, (5, 0, 0) still reaches the
        ' DAL.
        If CdPessoaUsuaria = Nothing And CdSeqDespesa = Nothing And NoItemDespesa = Nothing Then
            Throw New Exception("Erro na consulta da ItemDespesa, não foi informado o código para pesquisa")
        End If

        Dim ItemDespesaDAO As IItemDespesaDAL = FabricaDeDados.FabricarItemDespesaDAL()
        Dim drItemDespesa As Data.Common.DbDataReader
        Dim ItemDespesaBO As ItemDespesaBO = Nothing

        Try

            ' The three key parts are forwarded in their declared order: user, expense sequence,
            ' item number.
            drItemDespesa = ItemDespesaDAO._obter(Me.BDados, CdPessoaUsuaria, CdSeqDespesa, NoItemDespesa)
            If drItemDespesa.Read Then
                Dim resItemDespesa As New ItemDespesaBO(Me.BDados)
                With resItemDespesa
                    ' Shares its mapping with _consultarItemDespesa: NULL codes and amounts become
                    ' 0, NULL texts become empty strings, NULL flags become False. The account and
                    ' result-centre names come from the result set alongside their codes.
                    If ((drItemDespesa("Cd_CentroDeResultado") Is DBNull.Value) = False) Then
                        .CdCentroDeResultado = drItemDespesa("Cd_CentroDeResultado")
                    Else
                        .CdCentroDeResultado = 0
                    End If
                    If ((drItemDespesa("Cd_ContaGerencial") Is DBNull.Value) = False) Then
                        .CdContaGerencial = drItemDespesa("Cd_ContaGerencial")
                    Else
                        .CdContaGerencial = 0
                    End If
                    If ((drItemDespesa("Cd_PessoaUsuaria") Is DBNull.Value) = False) Then
                        .CdPessoaUsuaria = drItemDespesa("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If ((drItemDespesa("Cd_SeqDespesa") Is DBNull.Value) = False) Then
                        .CdSeqDespesa = drItemDespesa("Cd_SeqDespesa")
                    Else
                        .CdSeqDespesa = 0
                    End If
                    If ((drItemDespesa("Ic_Sincronizado") Is DBNull.Value) = False) Then
                        .IcSincronizado = drItemDespesa("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If ((drItemDespesa("Nm_HistoricoComplementar") Is DBNull.Value) = False) Then
                        .NmHistoricoComplementar = drItemDespesa("Nm_HistoricoComplementar")
                    Else
                        .NmHistoricoComplementar = String.Empty
                    End If
                    If ((drItemDespesa("No_ItemDespesa") Is DBNull.Value) = False) Then
                        .NoItemDespesa = drItemDespesa("No_ItemDespesa")
                    Else
                        .NoItemDespesa = 0
                    End If
                    ' A NULL amount becomes 0.00, so an item with no stored amount adds nothing to
                    ' any sum a caller computes.
                    If ((drItemDespesa("Vl_Lancamento") Is DBNull.Value) = False) Then
                        .VlLancamento = drItemDespesa("Vl_Lancamento")
                    Else
                        .VlLancamento = 0.00
                    End If
                    If ((drItemDespesa("Nm_ContaGerencial") Is DBNull.Value) = False) Then
                        .NmContaGerencial = drItemDespesa("Nm_ContaGerencial")
                    Else
                        .NmContaGerencial = String.Empty
                    End If
                    If ((drItemDespesa("Nm_CentroDeResultado") Is DBNull.Value) = False) Then
                        .NmCentroDeResultado = drItemDespesa("Nm_CentroDeResultado")
                    Else
                        .NmCentroDeResultado = String.Empty
                    End If
                    If ((drItemDespesa("No_CheckSum") Is DBNull.Value) = False) Then
                        .NoCheckSum = drItemDespesa("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ItemDespesaBO = resItemDespesa
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If drItemDespesa IsNot Nothing Then
                drItemDespesa.Close()
            End If
        End Try
        Return ItemDespesaBO
    End Function

    ''' <summary>
    ''' Lists every item of one expense, in reader order, and returns an empty list when there are
    ''' no rows. Requires an open connection; only the reader is closed here.
    ''' </summary>
    Friend Function _consultarItemDespesa(CdPessoaUsuaria As Integer, CdSeqDespesa As Integer) As List(Of ItemDespesaBO)
        Dim ItemDespesaDAO As IItemDespesaDAL = FabricaDeDados.FabricarItemDespesaDAL()
        Dim drItemDespesa As Data.Common.DbDataReader = Nothing
        Dim ListItemDespesaBO As New List(Of ItemDespesaBO)
        Dim ItemDespesaBO As ItemDespesaBO

        Try

            ' The fourth DAL argument is fixed at 0 on every call, so only the user and expense
            ' sequence vary.
            drItemDespesa = ItemDespesaDAO._consultar(Me.BDados, CdPessoaUsuaria, CdSeqDespesa, 0)

            Do While drItemDespesa.Read
                ItemDespesaBO = New ItemDespesaBO(Me.BDados)
                With ItemDespesaBO
                    ' Same mapping as _obterItemDespesa. Keep the two in step when a column is
                    ' added or renamed.
                    If ((drItemDespesa("Cd_CentroDeResultado") Is DBNull.Value) = False) Then
                        .CdCentroDeResultado = drItemDespesa("Cd_CentroDeResultado")
                    Else
                        .CdCentroDeResultado = 0
                    End If
                    If ((drItemDespesa("Cd_ContaGerencial") Is DBNull.Value) = False) Then
                        .CdContaGerencial = drItemDespesa("Cd_ContaGerencial")
                    Else
                        .CdContaGerencial = 0
                    End If
                    If ((drItemDespesa("Cd_PessoaUsuaria") Is DBNull.Value) = False) Then
                        .CdPessoaUsuaria = drItemDespesa("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If ((drItemDespesa("Cd_SeqDespesa") Is DBNull.Value) = False) Then
                        .CdSeqDespesa = drItemDespesa("Cd_SeqDespesa")
                    Else
                        .CdSeqDespesa = 0
                    End If
                    If ((drItemDespesa("Ic_Sincronizado") Is DBNull.Value) = False) Then
                        .IcSincronizado = drItemDespesa("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If ((drItemDespesa("Nm_HistoricoComplementar") Is DBNull.Value) = False) Then
                        .NmHistoricoComplementar = drItemDespesa("Nm_HistoricoComplementar")
                    Else
                        .NmHistoricoComplementar = String.Empty
                    End If
                    If ((drItemDespesa("No_ItemDespesa") Is DBNull.Value) = False) Then
                        .NoItemDespesa = drItemDespesa("No_ItemDespesa")
                    Else
                        .NoItemDespesa = 0
                    End If
                    If ((drItemDespesa("Vl_Lancamento") Is DBNull.Value) = False) Then
                        .VlLancamento = drItemDespesa("Vl_Lancamento")
                    Else
                        .VlLancamento = 0.00
                    End If
                    If ((drItemDespesa("Nm_ContaGerencial") Is DBNull.Value) = False) Then
                        .NmContaGerencial = drItemDespesa("Nm_ContaGerencial")
                    Else
                        .NmContaGerencial = String.Empty
                    End If
                    If ((drItemDespesa("Nm_CentroDeResultado") Is DBNull.Value) = False) Then
                        .NmCentroDeResultado = drItemDespesa("Nm_CentroDeResultado")
                    Else
                        .NmCentroDeResultado = String.Empty
                    End If
                    If ((drItemDespesa("No_CheckSum") Is DBNull.Value) = False) Then
                        .NoCheckSum = drItemDespesa("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ' Each BO is added only after all of its columns have been copied.
                ListItemDespesaBO.Add(ItemDespesaBO)

            Loop

        Catch ex As Exception
            Throw ex
        Finally
            If drItemDespesa IsNot Nothing Then
                drItemDespesa.Close()
            End If
        End Try
        Return ListItemDespesaBO
    End Function

#End Region
#Region "ContaAPagar"
    ''' <summary>
    ''' Re-saves every account payable returned for CdPessoaUsuaria and NoContasAPagar in one
    ''' RequiresNew transaction. Both keys must be nonzero and the user needs the Consultar flag,
    ''' because the load goes through _consultarContaAPagar, which checks both.
    ''' </summary>
    Public Sub SalvarContaAPagar(CdPessoaUsuaria As Integer, NoContasAPagar As Integer)

        Dim listContaAPagar As New List(Of ContaAPagarBO)
        Try
            Using TS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                Call Me._salvarContaAPagar(CdPessoaUsuaria, NoContasAPagar)

                TS.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Writes one account payable with the given situation, payment form, protest days, due date,
    ''' debit balance, type, posting date, system-posted flag and person. It runs in its own
    ''' RequiresNew transaction through _salvarContaAPagar.
    ''' </summary>
    Public Sub SalvarContaAPagar(CdPessoaUsuaria As Integer, NoContasAPagar As Integer, NoSituacao As Integer, CdFPag As Integer, QtDiasProtesto As Integer, DtVencimento As Date, VlSaldoDebito As Decimal, CdTipoContaAPagar As Integer, DtLancamento As Date, IcLancamentoFeitoPeloSistema As Boolean, CdPessoa As Integer)
        Try
            Using TS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                Call Me._salvarContaAPagar(CdPessoaUsuaria, NoContasAPagar, NoSituacao, CdFPag, QtDiasProtesto, DtVencimento, VlSaldoDebito, CdTipoContaAPagar, DtLancamento, IcLancamentoFeitoPeloSistema, CdPessoa)

                TS.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the single account payable identified by the two keys, loading it by key first. The
    ''' zero-key check and the Consultar check of _consultarContaAPagar are not on this path.
    ''' </summary>
    Public Sub ExcluirConta(CdPessoaUsuaria As Integer, NoContasAPagar As Integer)
        Try
            Using TS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                ' Goes through _excluirConta, the single-record path, and not the list path that
                ' ExcluirContaAPagar uses.
                Call Me._excluirConta(CdPessoaUsuaria, NoContasAPagar)

                TS.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every account payable that _consultarContaAPagar returns for the keys. It therefore
    ''' throws when either key is 0 and requires the Consultar flag. All deletes share one
    ''' transaction.
    ''' </summary>
    Public Sub ExcluirContaAPagar(CdPessoaUsuaria As Integer, NoContasAPagar As Integer)
        Try
            Using TS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                Call Me._excluirContaAPagar(CdPessoaUsuaria, NoContasAPagar)

                TS.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the connection around _obterContaAPagar, which also checks the Consultar flag. Returns
    ''' Nothing when no row matches.
    ''' </summary>
    Public Function ObterContaAPagar(CdPessoaUsuaria As Integer, NoContasAPagar As Integer) As ContaAPagarBO
        Dim ContaAPagarBO As ContaAPagarBO

        Try
            Me.BDados.AbrirConexao()

            ContaAPagarBO = Me._obterContaAPagar(CdPessoaUsuaria, NoContasAPagar)


        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
        Return ContaAPagarBO

    End Function
    ''' <summary>
    ''' Although it takes a single account number, it returns a list: every row the DAL yields for
    ''' the two keys, each mapped to a BO.
    ''' </summary>
    Public Function ConsultarContaAPagar(CdPessoaUsuaria As Integer, NoContasAPagar As Integer) As List(Of ContaAPagarBO)
        Dim ListContaAPagarBO As List(Of ContaAPagarBO)

        Try
            Me.BDados.AbrirConexao()

            ListContaAPagarBO = Me._consultarContaAPagar(CdPessoaUsuaria, NoContasAPagar)


        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
        Return ListContaAPagarBO
    End Function

    ''' <summary>
    ''' Loads and re-saves each account payable unchanged. It inherits the nonzero-key and
    ''' permission checks of _consultarContaAPagar.
    ''' </summary>
    Friend Sub _salvarContaAPagar(CdPessoaUsuaria As Integer, NoContasAPagar As Integer)
        Dim listContaAPagarBO As List(Of ContaAPagarBO) = Me._consultarContaAPagar(CdPessoaUsuaria, NoContasAPagar)

        For Each ContaAPagarBO In listContaAPagarBO
            With ContaAPagarBO
                .DefinirBDados(Me.BDados)
                ._salvar()
            End With
        Next
    End Sub

    ''' <summary>
    ''' Loads the account by its two keys, assigns the caller's values and saves, then returns the
    ''' saved BO. Fields not passed in, such as the debit, discount, surcharge and interest amounts,
    ''' keep the values they hold after _consultar.
    ''' </summary>
    Friend Function _salvarContaAPagar(CdPessoaUsuaria As Integer, NoContasAPagar As Integer, NoSituacao As Integer, CdFPag As Integer, QtDiasProtesto As Integer, DtVencimento As Date, VlSaldoDebito As Decimal, CdTipoContaAPagar As Integer, DtLancamento As Date, IcLancamentoFeitoPeloSistema As Boolean, CdPessoa As Integer) As ContaAPagarBO
        Dim ContaAPagarBO As New ContaAPagarBO(Me.BDados)

        With ContaAPagarBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .NoContasAPagar = NoContasAPagar
            ' Called while only the two keys are set, before any caller value is assigned.
            ._consultar()

            ' Assigned after the load, so these values are the ones _salvar sees.
            .NoSituacao = NoSituacao
            .CdFPag = CdFPag
            .QtDiasProtesto = QtDiasProtesto
            .DtVencimento = DtVencimento
            .VlSaldoDebito = VlSaldoDebito
            .CdTipoContaAPagar = CdTipoContaAPagar
            .DtLancamento = DtLancamento
            .DtVencimento = DtVencimento
            .IcLancamentoFeitoPeloSistema = IcLancamentoFeitoPeloSistema
            .CdPessoa = CdPessoa

            ._salvar()
        End With

        Return ContaAPagarBO
    End Function
    ''' <summary>
    ''' The BO is bound to this BancoDeDados by its constructor. It is loaded by key and then the
    ''' one account is deleted.
    ''' </summary>
    Friend Sub _excluirConta(CdPessoaUsuaria As Integer, NoContasAPagar As Integer)

        Dim ContaAPagarBO As New ContaAPagarBO(Me.BDados)

        With ContaAPagarBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .NoContasAPagar = NoContasAPagar
            ._consultar()

            ._excluir()
        End With


    End Sub
    ''' <summary>
    ''' Reads the whole list first, closing its reader, and only then loads and deletes each account
    ''' in turn.
    ''' </summary>
    Friend Sub _excluirContaAPagar(CdPessoaUsuaria As Integer, NoContasAPagar As Integer)
        Dim listContaAPagarBO As List(Of ContaAPagarBO) = Me._consultarContaAPagar(CdPessoaUsuaria, NoContasAPagar)

        For Each ContaAPagarBO In listContaAPagarBO
            With ContaAPagarBO
                .DefinirBDados(Me.BDados)
                ._consultar()
                ._excluir()
            End With
        Next
    End Sub

    ''' <summary>
    ''' Returns the first matching account payable, or Nothing. Requires the Consultar flag and an
    ''' open connection.
    ''' </summary>
    Friend Function _obterContaAPagar(CdPessoaUsuaria As Integer, NoContasAPagar As Integer) As ContaAPagarBO
        ' Throws only when both keys are 0, so (3, 0) passes. _consultarContaAPagar, by contrast,
        ' rejects a single zero key.
        If CdPessoaUsuaria = Nothing And NoContasAPagar = Nothing Then
            Throw New Exception("Erro na consulta da ContaAPagar, não foi informado o código para pesquisa")
        End If

        Dim ContaAPagarDAO As IContaAPagarDAL = FabricaDeDados.FabricarContaAPagarDAL()
        Dim drContaAPagar As Data.Common.DbDataReader
        Dim ContaAPagarBO As ContaAPagarBO = Nothing

        Try
            If (_acessoPermitido("Consultar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The DAL receives the user and then the account number, both as given.
            drContaAPagar = ContaAPagarDAO._obter(Me.BDados, CdPessoaUsuaria, NoContasAPagar)
            If drContaAPagar.Read Then
                Dim resContaAPagar As New ContaAPagarBO(Me.BDados)
                With resContaAPagar
                    ' NULL codes become 0 and NULL money columns (surcharge, debit, discounts,
                    ' daily interest, fine, payments, balance) become 0.00. NULL document and
                    ' barcode texts become empty strings, and NULL dates become Date.MinValue.
                    If ((drContaAPagar("Cd_BancoContaAPagar") Is DBNull.Value) = False) Then
                        .CdBancoContaAPagar = drContaAPagar("Cd_BancoContaAPagar")
                    Else
                        .CdBancoContaAPagar = 0
                    End If
                    If ((drContaAPagar("Cd_FPag") Is DBNull.Value) = False) Then
                        .CdFPag = drContaAPagar("Cd_FPag")
                    Else
                        .CdFPag = 0
                    End If
                    If ((drContaAPagar("Cd_Pessoa") Is DBNull.Value) = False) Then
                        .CdPessoa = drContaAPagar("Cd_Pessoa")
                    Else
                        .CdPessoa = 0
                    End If
                    If ((drContaAPagar("Cd_PessoaUsuaria") Is DBNull.Value) = False) Then
                        .CdPessoaUsuaria = drContaAPagar("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If ((drContaAPagar("Cd_TipoContaAPagar") Is DBNull.Value) = False) Then
                        .CdTipoContaAPagar = drContaAPagar("Cd_TipoContaAPagar")
                    Else
                        .CdTipoContaAPagar = 0
                    End If
                    If ((drContaAPagar("Dt_Lancamento") Is DBNull.Value) = False) Then
                        .DtLancamento = drContaAPagar("Dt_Lancamento")
                    Else
                        .DtLancamento = Nothing
                    End If
                    If ((drContaAPagar("Dt_Vencimento") Is DBNull.Value) = False) Then
                        .DtVencimento = drContaAPagar("Dt_Vencimento")
                    Else
                        .DtVencimento = Nothing
                    End If
                    If ((drContaAPagar("Ic_LancamentoFeitoPeloSistema") Is DBNull.Value) = False) Then
                        .IcLancamentoFeitoPeloSistema = drContaAPagar("Ic_LancamentoFeitoPeloSistema")
                    Else
                        .IcLancamentoFeitoPeloSistema = False
                    End If
                    If ((drContaAPagar("Ic_Sincronizado") Is DBNull.Value) = False) Then
                        .IcSincronizado = drContaAPagar("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If ((drContaAPagar("Id_DocumentoFornecedor") Is DBNull.Value) = False) Then
                        .IdDocumentoFornecedor = drContaAPagar("Id_DocumentoFornecedor")
                    Else
                        .IdDocumentoFornecedor = String.Empty
                    End If
                    If ((drContaAPagar("No_CodigoBarras") Is DBNull.Value) = False) Then
                        .NoCodigoBarras = drContaAPagar("No_CodigoBarras")
                    Else
                        .NoCodigoBarras = String.Empty
                    End If
                    If ((drContaAPagar("No_ContasAPagar") Is DBNull.Value) = False) Then
                        .NoContasAPagar = drContaAPagar("No_ContasAPagar")
                    Else
                        .NoContasAPagar = 0
                    End If
                    ' The expense sequence column is copied as stored, and a NULL becomes 0.
                    If ((drContaAPagar("No_SeqDespesa") Is DBNull.Value) = False) Then
                        .NoSeqDespesa = drContaAPagar("No_SeqDespesa")
                    Else
                        .NoSeqDespesa = 0
                    End If
                    If ((drContaAPagar("No_Situacao") Is DBNull.Value) = False) Then
                        .NoSituacao = drContaAPagar("No_Situacao")
                    Else
                        .NoSituacao = 0
                    End If
                    If ((drContaAPagar("Qt_DiasProtesto") Is DBNull.Value) = False) Then
                        .QtDiasProtesto = drContaAPagar("Qt_DiasProtesto")
                    Else
                        .QtDiasProtesto = 0
                    End If
                    If ((drContaAPagar("Vl_Acrescimo") Is DBNull.Value) = False) Then
                        .VlAcrescimo = drContaAPagar("Vl_Acrescimo")
                    Else
                        .VlAcrescimo = 0.00
                    End If
                    If ((drContaAPagar("Vl_Debito") Is DBNull.Value) = False) Then
                        .VlDebito = drContaAPagar("Vl_Debito")
                    Else
                        .VlDebito = 0.00
                    End If
                    If ((drContaAPagar("Vl_Descontos") Is DBNull.Value) = False) Then
                        .VlDescontos = drContaAPagar("Vl_Descontos")
                    Else
                        .VlDescontos = 0.00
                    End If
                    If ((drContaAPagar("Vl_MoraDiaria") Is DBNull.Value) = False) Then
                        .VlMoraDiaria = drContaAPagar("Vl_MoraDiaria")
                    Else
                        .VlMoraDiaria = 0.00
                    End If
                    If ((drContaAPagar("Vl_MoraMulta") Is DBNull.Value) = False) Then
                        .VlMoraMulta = drContaAPagar("Vl_MoraMulta")
                    Else
                        .VlMoraMulta = 0.00
                    End If
                    If ((drContaAPagar("Vl_Pagamentos") Is DBNull.Value) = False) Then
                        .VlPagamentos = drContaAPagar("Vl_Pagamentos")
                    Else
                        .VlPagamentos = 0.00
                    End If
                    If ((drContaAPagar("Vl_SaldoDebito") Is DBNull.Value) = False) Then
                        .VlSaldoDebito = drContaAPagar("Vl_SaldoDebito")
                    Else
                        .VlSaldoDebito = 0.00
                    End If
                    ' The descriptive texts for supplier, description, situation and payment form
                    ' are read from the result set; a NULL becomes an empty string.
                    If ((drContaAPagar("Nm_Fornecedor") Is DBNull.Value) = False) Then
                        .NmFornecedor = drContaAPagar("Nm_Fornecedor")
                    Else
                        .NmFornecedor = String.Empty
                    End If
                    If ((drContaAPagar("Ds_ContaAPagar") Is DBNull.Value) = False) Then
                        .DsContaAPagar = drContaAPagar("Ds_ContaAPagar")
                    Else
                        .DsContaAPagar = String.Empty
                    End If
                    If ((drContaAPagar("Ds_Situacao") Is DBNull.Value) = False) Then
                        .DsSituacao = drContaAPagar("Ds_Situacao")
                    Else
                        .DsSituacao = String.Empty
                    End If
                    If ((drContaAPagar("Ds_FPag") Is DBNull.Value) = False) Then
                        .DsFPag = drContaAPagar("Ds_FPag")
                    Else
                        .DsFPag = String.Empty
                    End If
                    If ((drContaAPagar("No_CheckSum") Is DBNull.Value) = False) Then
                        .NoCheckSum = drContaAPagar("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ContaAPagarBO = resContaAPagar
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If drContaAPagar IsNot Nothing Then
                drContaAPagar.Close()
            End If
        End Try
        Return ContaAPagarBO
    End Function

    ''' <summary>
    ''' Lists the accounts payable for exactly the two keys after checking the keys and the
    ''' Consultar flag. Requires an open connection; only the reader is closed here.
    ''' </summary>
    Friend Function _consultarContaAPagar(CdPessoaUsuaria As Integer, NoContasAPagar As Integer) As List(Of ContaAPagarBO)
        Dim ContaAPagarDAO As IContaAPagarDAL = FabricaDeDados.FabricarContaAPagarDAL()
        Dim drContaAPagar As Data.Common.DbDataReader = Nothing
        Dim ListContaAPagarBO As New List(Of ContaAPagarBO)
        Dim ContaAPagarBO As ContaAPagarBO

        ' OrElse makes a single zero key enough to throw: (5, 0) and (0, 12) both fail. The check
        ' sits before the Try, so no permission lookup or query happens.
        If NoContasAPagar = Nothing OrElse CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da ContaAPagar, não foi informado o código para pesquisa")
        End If

        Try
            ' The permission lookup runs on the caller's open connection, before any row is read.
            If (_acessoPermitido("Consultar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Named arguments pass only the two keys; every other DAL parameter takes its declared
            ' optional default.
            drContaAPagar = ContaAPagarDAO._consultar(Me.BDados, CdPessoaUsuaria:=CdPessoaUsuaria, NoContasAPagar:=NoContasAPagar)

            Do While drContaAPagar.Read
                ContaAPagarBO = New ContaAPagarBO(Me.BDados)
                With ContaAPagarBO
                    ' Same mapping as _obterContaAPagar, column for column; change both together.
                    If ((drContaAPagar("Cd_BancoContaAPagar") Is DBNull.Value) = False) Then
                        .CdBancoContaAPagar = drContaAPagar("Cd_BancoContaAPagar")
                    Else
                        .CdBancoContaAPagar = 0
                    End If
                    If ((drContaAPagar("Cd_FPag") Is DBNull.Value) = False) Then
                        .CdFPag = drContaAPagar("Cd_FPag")
                    Else
                        .CdFPag = 0
                    End If
                    If ((drContaAPagar("Cd_Pessoa") Is DBNull.Value) = False) Then
                        .CdPessoa = drContaAPagar("Cd_Pessoa")
                    Else
                        .CdPessoa = 0
                    End If
                    If ((drContaAPagar("Cd_PessoaUsuaria") Is DBNull.Value) = False) Then
                        .CdPessoaUsuaria = drContaAPagar("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If ((drContaAPagar("Cd_TipoContaAPagar") Is DBNull.Value) = False) Then
                        .CdTipoContaAPagar = drContaAPagar("Cd_TipoContaAPagar")
                    Else
                        .CdTipoContaAPagar = 0
                    End If
                    If ((drContaAPagar("Dt_Lancamento") Is DBNull.Value) = False) Then
                        .DtLancamento = drContaAPagar("Dt_Lancamento")
                    Else
                        .DtLancamento = Nothing
                    End If
                    If ((drContaAPagar("Dt_Vencimento") Is DBNull.Value) = False) Then
                        .DtVencimento = drContaAPagar("Dt_Vencimento")
                    Else
                        .DtVencimento = Nothing
                    End If
                    If ((drContaAPagar("Ic_LancamentoFeitoPeloSistema") Is DBNull.Value) = False) Then
                        .IcLancamentoFeitoPeloSistema = drContaAPagar("Ic_LancamentoFeitoPeloSistema")
                    Else
                        .IcLancamentoFeitoPeloSistema = False
                    End If
                    If ((drContaAPagar("Ic_Sincronizado") Is DBNull.Value) = False) Then
                        .IcSincronizado = drContaAPagar("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If ((drContaAPagar("Id_DocumentoFornecedor") Is DBNull.Value) = False) Then
                        .IdDocumentoFornecedor = drContaAPagar("Id_DocumentoFornecedor")
                    Else
                        .IdDocumentoFornecedor = String.Empty
                    End If
                    If ((drContaAPagar("No_CodigoBarras") Is DBNull.Value) = False) Then
                        .NoCodigoBarras = drContaAPagar("No_CodigoBarras")
                    Else
                        .NoCodigoBarras = String.Empty
                    End If
                    If ((drContaAPagar("No_ContasAPagar") Is DBNull.Value) = False) Then
                        .NoContasAPagar = drContaAPagar("No_ContasAPagar")
                    Else
                        .NoContasAPagar = 0
                    End If
                    If ((drContaAPagar("No_SeqDespesa") Is DBNull.Value) = False) Then
                        .NoSeqDespesa = drContaAPagar("No_SeqDespesa")
                    Else
                        .NoSeqDespesa = 0
                    End If
                    If ((drContaAPagar("No_Situacao") Is DBNull.Value) = False) Then
                        .NoSituacao = drContaAPagar("No_Situacao")
                    Else
                        .NoSituacao = 0
                    End If
                    If ((drContaAPagar("Qt_DiasProtesto") Is DBNull.Value) = False) Then
                        .QtDiasProtesto = drContaAPagar("Qt_DiasProtesto")
                    Else
                        .QtDiasProtesto = 0
                    End If
                    If ((drContaAPagar("Vl_Acrescimo") Is DBNull.Value) = False) Then
                        .VlAcrescimo = drContaAPagar("Vl_Acrescimo")
                    Else
                        .VlAcrescimo = 0.00
                    End If
                    If ((drContaAPagar("Vl_Debito") Is DBNull.Value) = False) Then
                        .VlDebito = drContaAPagar("Vl_Debito")
                    Else
                        .VlDebito = 0.00
                    End If
                    If ((drContaAPagar("Vl_Descontos") Is DBNull.Value) = False) Then
                        .VlDescontos = drContaAPagar("Vl_Descontos")
                    Else
                        .VlDescontos = 0.00
                    End If
                    If ((drContaAPagar("Vl_MoraDiaria") Is DBNull.Value) = False) Then
                        .VlMoraDiaria = drContaAPagar("Vl_MoraDiaria")
                    Else
                        .VlMoraDiaria = 0.00
                    End If
                    If ((drContaAPagar("Vl_MoraMulta") Is DBNull.Value) = False) Then
                        .VlMoraMulta = drContaAPagar("Vl_MoraMulta")
                    Else
                        .VlMoraMulta = 0.00
                    End If
                    If ((drContaAPagar("Vl_Pagamentos") Is DBNull.Value) = False) Then
                        .VlPagamentos = drContaAPagar("Vl_Pagamentos")
                    Else
                        .VlPagamentos = 0.00
                    End If
                    If ((drContaAPagar("Vl_SaldoDebito") Is DBNull.Value) = False) Then
                        .VlSaldoDebito = drContaAPagar("Vl_SaldoDebito")
                    Else
                        .VlSaldoDebito = 0.00
                    End If
                    If ((drContaAPagar("Nm_Fornecedor") Is DBNull.Value) = False) Then
                        .NmFornecedor = drContaAPagar("Nm_Fornecedor")
                    Else
                        .NmFornecedor = String.Empty
                    End If
                    If ((drContaAPagar("Ds_ContaAPagar") Is DBNull.Value) = False) Then
                        .DsContaAPagar = drContaAPagar("Ds_ContaAPagar")
                    Else
                        .DsContaAPagar = String.Empty
                    End If
                    If ((drContaAPagar("Ds_Situacao") Is DBNull.Value) = False) Then
                        .DsSituacao = drContaAPagar("Ds_Situacao")
                    Else
                        .DsSituacao = String.Empty
                    End If
                    If ((drContaAPagar("Ds_FPag") Is DBNull.Value) = False) Then
                        .DsFPag = drContaAPagar("Ds_FPag")
                    Else
                        .DsFPag = String.Empty
                    End If
                    If ((drContaAPagar("No_CheckSum") Is DBNull.Value) = False) Then
                        .NoCheckSum = drContaAPagar("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ' Each BO is added only after all of its columns have been mapped.
                ListContaAPagarBO.Add(ContaAPagarBO)

            Loop

        Catch ex As Exception
            Throw ex
        Finally
            If drContaAPagar IsNot Nothing Then
                drContaAPagar.Close()
            End If
        End Try
        Return ListContaAPagarBO
    End Function

#End Region
#Region "ConBan"
    ''' <summary>
    ''' Re-saves every bank account that _consultarConBan finds for the four key parts, in one
    ''' RequiresNew transaction.
    ''' </summary>
    Public Sub SalvarConBan(CdPessoaUsuaria As Integer, CdBanco As Integer, CdAgencia As Integer, CdConta As Integer)

        Dim listConBan As New List(Of ConBanBO)
        Try
            Using TS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                Call Me._salvarConBan(CdPessoaUsuaria, CdBanco, CdAgencia, CdConta)

                TS.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Writes one bank account keyed by user, agency, bank and account number, in its own
    ''' transaction. Here CdAgencia comes before CdBanco, which matches the Friend overload it
    ''' calls.
    ''' </summary>
    Public Sub SalvarConBan(CdPessoaUsuaria As Integer, CdAgencia As Integer, CdBanco As Integer, CdConta As Integer, DvAgencia As Char, DvConta As String, NmCorrentista As String, CdTelefone As String, NmGerente As String, VlLimiteChequeEsp As Decimal, CdClienteBanco As Integer, CdContaCMC7 As String, CdContaGerencialAtivo As Integer, CdConBan As Integer)
        Try
            Using TS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                Call Me._salvarConBan(CdPessoaUsuaria, CdAgencia, CdBanco, CdConta, DvAgencia, DvConta, NmCorrentista, CdTelefone, NmGerente, VlLimiteChequeEsp, CdClienteBanco, CdContaCMC7, CdContaGerencialAtivo, CdConBan)

                TS.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Calls the same _excluirConBan, with the same arguments, as ExcluirConBan, so the two methods
    ''' behave alike.
    ''' </summary>
    Public Sub ExcluirContaBanco(CdPessoaUsuaria As Integer, CdBanco As Integer, CdAgencia As Integer, CdConta As Integer)
        Try
            Using TS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                ' The values are passed by position as (CdBanco, CdAgencia) into parameters
                ' declared (CdAgencia, CdBanco). _excluirConBan passes them on the same way to
                ' _consultarConBan, whose parameters are again (CdBanco, CdAgencia). Bank and
                ' agency therefore reach the query under their own names; reordering one of these
                ' calls without the other would swap them.
                Call Me._excluirConBan(CdPessoaUsuaria, CdBanco, CdAgencia, CdConta)

                TS.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every bank account that the four key parts select, all in one transaction.
    ''' </summary>
    Public Sub ExcluirConBan(CdPessoaUsuaria As Integer, CdBanco As Integer, CdAgencia As Integer, CdConta As Integer)
        Try
            Using TS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                Call Me._excluirConBan(CdPessoaUsuaria, CdBanco, CdAgencia, CdConta)

                TS.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Takes bank before agency but passes them in _obterConBan's own order (agency, then bank), so
    ''' each value reaches the parameter of the same name. Returns Nothing when no row matches.
    ''' </summary>
    Public Function ObterConBan(CdPessoaUsuaria As Integer, CdBanco As Integer, CdAgencia As Integer, CdConta As Integer) As ConBanBO
        Dim ConBanBO As ConBanBO

        Try
            Me.BDados.AbrirConexao()

            ' _obterConBan checks the Consultar flag on the connection opened just above.
            ConBanBO = Me._obterConBan(CdPessoaUsuaria, CdAgencia, CdBanco, CdConta)


        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
        Return ConBanBO

    End Function
    ''' <summary>
    ''' Lists the bank accounts matching the four parts. It throws only when all four are 0.
    ''' </summary>
    Public Function ConsultarConBan(CdPessoaUsuaria As Integer, CdBanco As Integer, CdAgencia As Integer, CdConta As Integer) As List(Of ConBanBO)
        Dim ListConBanBO As List(Of ConBanBO)

        Try
            Me.BDados.AbrirConexao()

            ListConBanBO = Me._consultarConBan(CdPessoaUsuaria, CdBanco, CdAgencia, CdConta)


        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
        Return ListConBanBO
    End Function

    ''' <summary>
    ''' Loads each matching bank account and re-saves it as it is.
    ''' </summary>
    Friend Sub _salvarConBan(CdPessoaUsuaria As Integer, CdBanco As Integer, CdAgencia As Integer, CdConta As Integer)
        Dim listConBanBO As List(Of ConBanBO) = Me._consultarConBan(CdPessoaUsuaria, CdBanco, CdAgencia, CdConta)

        For Each ConBanBO In listConBanBO
            With ConBanBO
                .DefinirBDados(Me.BDados)
                ._salvar()
            End With
        Next
    End Sub

    ''' <summary>
    ''' Sets the four key parts and calls _consultar before assigning the other ten fields, so the
    ''' caller's values are in place when _salvar runs. CdConBan is among the fields overwritten
    ''' after the load, not one of the key parts set before it.
    ''' </summary>
    Friend Function _salvarConBan(CdPessoaUsuaria As Integer, CdAgencia As Integer, CdBanco As Integer, CdConta As Integer, DvAgencia As Char, DvConta As String, NmCorrentista As String, CdTelefone As String, NmGerente As String, VlLimiteChequeEsp As Decimal, CdClienteBanco As Integer, CdContaCMC7 As String, CdContaGerencialAtivo As Integer, CdConBan As Integer) As ConBanBO
        Dim ConBanBO As New ConBanBO(Me.BDados)

        With ConBanBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdAgencia = CdAgencia
            .CdBanco = CdBanco
            .CdConta = CdConta
            ' Runs while only user, agency, bank and account are set.
            ._consultar()

            .DvAgencia = DvAgencia
            .DvConta = DvConta
            .NmCorrentista = NmCorrentista
            .CdTelefone = CdTelefone
            .NmGerente = NmGerente
            .VlLimiteChequeEsp = VlLimiteChequeEsp
            .CdClienteBanco = CdClienteBanco
            .CdContaCMC7 = CdContaCMC7
            .CdContaGerencialAtivo = CdContaGerencialAtivo
            .CdConBan = CdConBan

            ._salvar()
        End With

        Return ConBanBO
    End Function

    ''' <summary>
    ''' Deletes a single bank account loaded by its four key parts. The BO is built with this
    ''' BancoDeDados, so it needs no DefinirBDados call.
    ''' </summary>
    Friend Sub _excluirContaBanco(CdPessoaUsuaria As Integer, CdAgencia As Integer, CdBanco As Integer, CdConta As Integer)

        Dim ConBanBO As New ConBanBO(Me.BDados)

        With ConBanBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdAgencia = CdAgencia
            .CdBanco = CdBanco
            .CdConta = CdConta
            ._consultar()

            ._excluir()
        End With


    End Sub

    ''' <summary>
    ''' Loads the matching list, with the argument order traced at ExcluirContaBanco, and then loads
    ''' and deletes each account.
    ''' </summary>
    Friend Sub _excluirConBan(CdPessoaUsuaria As Integer, CdAgencia As Integer, CdBanco As Integer, CdConta As Integer)
        Dim listConBanBO As List(Of ConBanBO) = Me._consultarConBan(CdPessoaUsuaria, CdAgencia, CdBanco, CdConta)

        For Each ConBanBO In listConBanBO
            With ConBanBO
                .DefinirBDados(Me.BDados)
                ._consultar()
                ._excluir()
            End With
        Next
    End Sub

    ''' <summary>
    ''' Returns the first matching bank account, or Nothing, after checking the Consultar flag.
    ''' Throws only when all four key parts are 0.
    ''' </summary>
    Friend Function _obterConBan(CdPessoaUsuaria As Integer, CdAgencia As Integer, CdBanco As Integer, CdConta As Integer) As ConBanBO
        If CdAgencia = Nothing And CdBanco = Nothing And CdConta = Nothing And CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da ConBan, não foi informado o código para pesquisa")
        End If
        Dim ConBanDAO As IConBanDAL = FabricaDeDados.FabricarConBanDAL()
        Dim drConBan As Data.Common.DbDataReader
        Dim ConBanBO As ConBanBO = Nothing

        Try

            If (_acessoPermitido("Consultar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The DAL receives agency, bank, account and then user, in that order.
            drConBan = ConBanDAO._obter(Me.BDados, CdAgencia, CdBanco, CdConta, CdPessoaUsuaria)
            If drConBan.Read Then
                Dim resConBan As New ConBanBO(Me.BDados)
                With resConBan
                    ' NULL numeric codes become 0. NULL texts (CMC7 code, phone, check digits,
                    ' names, description) become empty strings, and a NULL special-cheque limit
                    ' becomes 0.00.
                    If ((drConBan("Cd_Agencia") Is DBNull.Value) = False) Then
                        .CdAgencia = drConBan("Cd_Agencia")
                    Else
                        .CdAgencia = 0
                    End If
                    If ((drConBan("Cd_Banco") Is DBNull.Value) = False) Then
                        .CdBanco = drConBan("Cd_Banco")
                    Else
                        .CdBanco = 0
                    End If
                    If ((drConBan("Cd_ClienteBanco") Is DBNull.Value) = False) Then
                        .CdClienteBanco = drConBan("Cd_ClienteBanco")
                    Else
                        .CdClienteBanco = 0
                    End If
                    If ((drConBan("Cd_ConBan") Is DBNull.Value) = False) Then
                        .CdConBan = drConBan("Cd_ConBan")
                    Else
                        .CdConBan = 0
                    End If
                    If ((drConBan("Cd_Conta") Is DBNull.Value) = False) Then
                        .CdConta = drConBan("Cd_Conta")
                    Else
                        .CdConta = 0
                    End If
                    If ((drConBan("Cd_ContaCMC7") Is DBNull.Value) = False) Then
                        .CdContaCMC7 = drConBan("Cd_ContaCMC7")
                    Else
                        .CdContaCMC7 = String.Empty
                    End If
                    If ((drConBan("Cd_ContaGerencialAtivo") Is DBNull.Value) = False) Then
                        .CdContaGerencialAtivo = drConBan("Cd_ContaGerencialAtivo")
                    Else
                        .CdContaGerencialAtivo = 0
                    End If
                    If ((drConBan("Cd_PessoaUsuaria") Is DBNull.Value) = False) Then
                        .CdPessoaUsuaria = drConBan("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If ((drConBan("Cd_Telefone") Is DBNull.Value) = False) Then
                        .CdTelefone = drConBan("Cd_Telefone")
                    Else
                        .CdTelefone = String.Empty
                    End If
                    If ((drConBan("Dv_Agencia") Is DBNull.Value) = False) Then
                        .DvAgencia = drConBan("Dv_Agencia")
                    Else
                        .DvAgencia = String.Empty
                    End If
                    If ((drConBan("Dv_Conta") Is DBNull.Value) = False) Then
                        .DvConta = drConBan("Dv_Conta")
                    Else
                        .DvConta = String.Empty
                    End If
                    If ((drConBan("Ic_Sincronizado") Is DBNull.Value) = False) Then
                        .IcSincronizado = drConBan("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If ((drConBan("Nm_Correntista") Is DBNull.Value) = False) Then
                        .NmCorrentista = drConBan("Nm_Correntista")
                    Else
                        .NmCorrentista = String.Empty
                    End If
                    If ((drConBan("Nm_Gerente") Is DBNull.Value) = False) Then
                        .NmGerente = drConBan("Nm_Gerente")
                    Else
                        .NmGerente = String.Empty
                    End If
                    If ((drConBan("Vl_LimiteChequeEsp") Is DBNull.Value) = False) Then
                        .VlLimiteChequeEsp = drConBan("Vl_LimiteChequeEsp")
                    Else
                        .VlLimiteChequeEsp = 0.00
                    End If
                    If ((drConBan("Nm_Banco") Is DBNull.Value) = False) Then
                        .NmBanco = drConBan("Nm_Banco")
                    Else
                        .NmBanco = String.Empty
                    End If
                    If ((drConBan("Ds_Conta") Is DBNull.Value) = False) Then
                        .DsConta = drConBan("Ds_Conta")
                    Else
                        .DsConta = String.Empty
                    End If
                    If ((drConBan("No_CheckSum") Is DBNull.Value) = False) Then
                        .NoCheckSum = drConBan("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ConBanBO = resConBan
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If drConBan IsNot Nothing Then
                drConBan.Close()
            End If
        End Try
        Return ConBanBO
    End Function

    ''' <summary>
    ''' Lists bank accounts by the four key parts and throws only when all four are 0. Requires an
    ''' open connection; only the reader is closed here.
    ''' </summary>
    Friend Function _consultarConBan(CdPessoaUsuaria As Integer, CdBanco As Integer, CdAgencia As Integer, CdConta As Integer) As List(Of ConBanBO)
        If CdAgencia = Nothing And CdBanco = Nothing And CdConta = Nothing And CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da ConBan, não foi informado o código para pesquisa")
        End If
        Dim ConBanDAO As IConBanDAL = FabricaDeDados.FabricarConBanDAL()
        Dim drConBan As Data.Common.DbDataReader = Nothing
        Dim ListConBanBO As New List(Of ConBanBO)
        Dim ConBanBO As ConBanBO

        Try

            ' Every call passes agency, bank, two fixed 0s, account, an empty string, user, two
            ' more empty strings and -1. Only the four key values vary between calls.
            drConBan = ConBanDAO._consultar(Me.BDados, CdAgencia, CdBanco, 0, 0, CdConta, "", CdPessoaUsuaria, "", "", -1)

            Do While drConBan.Read
                ConBanBO = New ConBanBO(Me.BDados)
                With ConBanBO
                    ' Matches _obterConBan's mapping column for column.
                    If ((drConBan("Cd_Agencia") Is DBNull.Value) = False) Then
                        .CdAgencia = drConBan("Cd_Agencia")
                    Else
                        .CdAgencia = 0
                    End If
                    If ((drConBan("Cd_Banco") Is DBNull.Value) = False) Then
                        .CdBanco = drConBan("Cd_Banco")
                    Else
                        .CdBanco = 0
                    End If
                    If ((drConBan("Cd_ClienteBanco") Is DBNull.Value) = False) Then
                        .CdClienteBanco = drConBan("Cd_ClienteBanco")
                    Else
                        .CdClienteBanco = 0
                    End If
                    If ((drConBan("Cd_ConBan") Is DBNull.Value) = False) Then
                        .CdConBan = drConBan("Cd_ConBan")
                    Else
                        .CdConBan = 0
                    End If
                    If ((drConBan("Cd_Conta") Is DBNull.Value) = False) Then
                        .CdConta = drConBan("Cd_Conta")
                    Else
                        .CdConta = 0
                    End If
                    If ((drConBan("Cd_ContaCMC7") Is DBNull.Value) = False) Then
                        .CdContaCMC7 = drConBan("Cd_ContaCMC7")
                    Else
                        .CdContaCMC7 = String.Empty
                    End If
                    If ((drConBan("Cd_ContaGerencialAtivo") Is DBNull.Value) = False) Then
                        .CdContaGerencialAtivo = drConBan("Cd_ContaGerencialAtivo")
                    Else
                        .CdContaGerencialAtivo = 0
                    End If
                    If ((drConBan("Cd_PessoaUsuaria") Is DBNull.Value) = False) Then
                        .CdPessoaUsuaria = drConBan("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If ((drConBan("Cd_Telefone") Is DBNull.Value) = False) Then
                        .CdTelefone = drConBan("Cd_Telefone")
                    Else
                        .CdTelefone = String.Empty
                    End If
                    If ((drConBan("Dv_Agencia") Is DBNull.Value) = False) Then
                        .DvAgencia = drConBan("Dv_Agencia")
                    Else
                        .DvAgencia = String.Empty
                    End If
                    If ((drConBan("Dv_Conta") Is DBNull.Value) = False) Then
                        .DvConta = drConBan("Dv_Conta")
                    Else
                        .DvConta = String.Empty
                    End If
                    If ((drConBan("Ic_Sincronizado") Is DBNull.Value) = False) Then
                        .IcSincronizado = drConBan("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If ((drConBan("Nm_Correntista") Is DBNull.Value) = False) Then
                        .NmCorrentista = drConBan("Nm_Correntista")
                    Else
                        .NmCorrentista = String.Empty
                    End If
                    If ((drConBan("Nm_Gerente") Is DBNull.Value) = False) Then
                        .NmGerente = drConBan("Nm_Gerente")
                    Else
                        .NmGerente = String.Empty
                    End If
                    If ((drConBan("Vl_LimiteChequeEsp") Is DBNull.Value) = False) Then
                        .VlLimiteChequeEsp = drConBan("Vl_LimiteChequeEsp")
                    Else
                        .VlLimiteChequeEsp = 0.00
                    End If
                    If ((drConBan("Nm_Banco") Is DBNull.Value) = False) Then
                        .NmBanco = drConBan("Nm_Banco")
                    Else
                        .NmBanco = String.Empty
                    End If
                    If ((drConBan("Ds_Conta") Is DBNull.Value) = False) Then
                        .DsConta = drConBan("Ds_Conta")
                    Else
                        .DsConta = String.Empty
                    End If
                    If ((drConBan("No_CheckSum") Is DBNull.Value) = False) Then
                        .NoCheckSum = drConBan("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ListConBanBO.Add(ConBanBO)

            Loop

        Catch ex As Exception
            Throw ex
        Finally
            If drConBan IsNot Nothing Then
                drConBan.Close()
            End If
        End Try
        Return ListConBanBO
    End Function

#End Region
#Region "LanCaixaGeral"
    ''' <summary>
    ''' Re-saves each general cash entry found for the two keys in one RequiresNew transaction.
    ''' </summary>
    Public Sub SalvarLanCaixaGeral(CdPessoaUsuaria As Integer, NoLancamentoCaixaGeral As Integer)

        Dim listLanCaixaGeral As New List(Of LanCaixaGeralBO)
        Try
            Using TS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                Call Me._salvarLanCaixaGeral(CdPessoaUsuaria, NoLancamentoCaixaGeral)

                TS.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Writes one general cash entry with the given date, balance, amount, history, system flag,
    ''' cash box, cash sequence, reconciliation date and reconciliation flag, in its own
    ''' transaction.
    ''' </summary>
    Public Sub SalvarLanCaixaGeral(CdPessoaUsuaria As Integer, NoLancamentoCaixaGeral As Integer, DtLancamento As Date, VlSaldo As Decimal, VlLancamento As Decimal, DsHistorico As String, IcLancamentoFeitoPeloSistema As Boolean, CdCaixa As Integer, NoSequenciaLancamentoCaixa As Integer, DtConciliacao As Date, IcConciliado As Boolean)
        Try
            Using TS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                Call Me._salvarLanCaixaGeral(CdPessoaUsuaria, NoLancamentoCaixaGeral, DtLancamento, VlSaldo, VlLancamento, DsHistorico, IcLancamentoFeitoPeloSistema, CdCaixa, NoSequenciaLancamentoCaixa, DtConciliacao, IcConciliado)

                TS.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Same call and arguments as ExcluirLanCaixaGeral: both delete through _excluirLanCaixaGeral.
    ''' </summary>
    Public Sub ExcluirLancamentoCaixaGeral(CdPessoaUsuaria As Integer, NoLancamentoCaixaGeral As Integer)
        Try
            Using TS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                Call Me._excluirLanCaixaGeral(CdPessoaUsuaria, NoLancamentoCaixaGeral)

                TS.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every entry that _consultarLanCaixaGeral returns for the two keys, all in one
    ''' transaction.
    ''' </summary>
    Public Sub ExcluirLanCaixaGeral(CdPessoaUsuaria As Integer, NoLancamentoCaixaGeral As Integer)
        Try
            Using TS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                Call Me._excluirLanCaixaGeral(CdPessoaUsuaria, NoLancamentoCaixaGeral)

                TS.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Wraps _obterLanCaixaGeral in an open and a close of the connection. Returns Nothing when no
    ''' row matches.
    ''' </summary>
    Public Function ObterLanCaixaGeral(CdPessoaUsuaria As Integer, NoLancamentoCaixaGeral As Integer) As LanCaixaGeralBO
        Dim LanCaixaGeralBO As LanCaixaGeralBO

        Try
            Me.BDados.AbrirConexao()

            LanCaixaGeralBO = Me._obterLanCaixaGeral(CdPessoaUsuaria, NoLancamentoCaixaGeral)


        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
        Return LanCaixaGeralBO

    End Function
    ''' <summary>
    ''' Returns the entries found for the two keys, or an empty list. The connection is closed
    ''' before the list is returned.
    ''' </summary>
    Public Function ConsultarLanCaixaGeral(CdPessoaUsuaria As Integer, NoLancamentoCaixaGeral As Integer) As List(Of LanCaixaGeralBO)
        Dim ListLanCaixaGeralBO As List(Of LanCaixaGeralBO)

        Try
            Me.BDados.AbrirConexao()

            ListLanCaixaGeralBO = Me._consultarLanCaixaGeral(CdPessoaUsuaria, NoLancamentoCaixaGeral)


        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
        Return ListLanCaixaGeralBO
    End Function
    ''' <summary>
    ''' Loads each entry and calls _salvar on it unchanged.
    ''' </summary>
    Friend Sub _salvarLanCaixaGeral(CdPessoaUsuaria As Integer, NoLancamentoCaixaGeral As Integer)
        Dim listLanCaixaGeralBO As List(Of LanCaixaGeralBO) = Me._consultarLanCaixaGeral(CdPessoaUsuaria, NoLancamentoCaixaGeral)

        For Each LanCaixaGeralBO In listLanCaixaGeralBO
            With LanCaixaGeralBO
                .DefinirBDados(Me.BDados)
                ._salvar()
            End With
        Next
    End Sub

    ''' <summary>
    ''' Sets the keys, calls _consultar, assigns the nine fields and then calls _salvar, the same
    ''' order as the other single-record save helpers. The caller's values are therefore the ones
    ''' saved.
    ''' </summary>
    Friend Function _salvarLanCaixaGeral(CdPessoaUsuaria As Integer, NoLancamentoCaixaGeral As Integer, DtLancamento As Date, VlSaldo As Decimal, VlLancamento As Decimal, DsHistorico As String, IcLancamentoFeitoPeloSistema As Boolean, CdCaixa As Integer, NoSequenciaLancamentoCaixa As Integer, DtConciliacao As Date, IcConciliado As Boolean) As LanCaixaGeralBO
        Dim LanCaixaGeralBO As New LanCaixaGeralBO(Me.BDados)

        With LanCaixaGeralBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .NoLancamentoCaixaGeral = NoLancamentoCaixaGeral
            ._consultar()

            .DtLancamento = DtLancamento
            .VlSaldo = VlSaldo
            .VlLancamento = VlLancamento
            .DsHistorico = DsHistorico
            .IcLancamentoFeitoPeloSistema = IcLancamentoFeitoPeloSistema
            .CdCaixa = CdCaixa
            .NoSequenciaLancamentoCaixa = NoSequenciaLancamentoCaixa
            .DtConciliacao = DtConciliacao
            .IcConciliado = IcConciliado

            ._salvar()
        End With

        Return LanCaixaGeralBO
    End Function
    ''' <summary>
    ''' Loads one entry by its two keys and deletes it. The BO was built with this BancoDeDados.
    ''' </summary>
    Friend Sub _excluirLancamentoCaixaGeral(CdPessoaUsuaria As Integer, NoLancamentoCaixaGeral As Integer)

        Dim LanCaixaGeralBO As New LanCaixaGeralBO(Me.BDados)

        With LanCaixaGeralBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .NoLancamentoCaixaGeral = NoLancamentoCaixaGeral
            ._consultar()

            ._excluir()
        End With


    End Sub
    ''' <summary>
    ''' Reads the full list and closes its reader, then loads and deletes each entry in turn.
    ''' </summary>
    Friend Sub _excluirLanCaixaGeral(CdPessoaUsuaria As Integer, NoLancamentoCaixaGeral As Integer)
        Dim listLanCaixaGeralBO As List(Of LanCaixaGeralBO) = Me._consultarLanCaixaGeral(CdPessoaUsuaria, NoLancamentoCaixaGeral)

        For Each LanCaixaGeralBO In listLanCaixaGeralBO
            With LanCaixaGeralBO
                .DefinirBDados(Me.BDados)
                ._consultar()
                ._excluir()
            End With
        Next
    End Sub

    ''' <summary>
    ''' Returns the first matching entry, or Nothing. Requires an open connection.
    ''' </summary>
    Friend Function _obterLanCaixaGeral(CdPessoaUsuaria As Integer, NoLancamentoCaixaGeral As Integer) As LanCaixaGeralBO
        If CdPessoaUsuaria = Nothing And NoLancamentoCaixaGeral = Nothing Then
            Throw New Exception("Erro na consulta da LanCaixaGeral, não foi informado o código para pesquisa")
        End If

        Dim LanCaixaGeralDAO As ILanCaixaGeralDAL = FabricaDeDados.FabricarLanCaixaGeralDAL()
        Dim drLanCaixaGeral As Data.Common.DbDataReader
        Dim LanCaixaGeralBO As LanCaixaGeralBO = Nothing

        Try

            ' Throws above only when both keys are 0; any other pair, zero or not, reaches the
            ' DAL.
            drLanCaixaGeral = LanCaixaGeralDAO._obter(Me.BDados, CdPessoaUsuaria, NoLancamentoCaixaGeral)
            If drLanCaixaGeral.Read Then
                Dim resLanCaixaGeral As New LanCaixaGeralBO(Me.BDados)
                With resLanCaixaGeral
                    ' NULL codes and amounts become 0, NULL dates Date.MinValue and NULL flags
                    ' False. Ds_Abertura and No_Sequencial are read as text, so a NULL in either
                    ' becomes an empty string rather than 0.
                    If ((drLanCaixaGeral("Cd_Caixa") Is DBNull.Value) = False) Then
                        .CdCaixa = drLanCaixaGeral("Cd_Caixa")
                    Else
                        .CdCaixa = 0
                    End If
                    If ((drLanCaixaGeral("Cd_PessoaUsuaria") Is DBNull.Value) = False) Then
                        .CdPessoaUsuaria = drLanCaixaGeral("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If ((drLanCaixaGeral("Ds_Historico") Is DBNull.Value) = False) Then
                        .DsHistorico = drLanCaixaGeral("Ds_Historico")
                    Else
                        .DsHistorico = String.Empty
                    End If
                    If ((drLanCaixaGeral("Dt_Conciliacao") Is DBNull.Value) = False) Then
                        .DtConciliacao = drLanCaixaGeral("Dt_Conciliacao")
                    Else
                        .DtConciliacao = Nothing
                    End If
                    If ((drLanCaixaGeral("Dt_Lancamento") Is DBNull.Value) = False) Then
                        .DtLancamento = drLanCaixaGeral("Dt_Lancamento")
                    Else
                        .DtLancamento = Nothing
                    End If
                    If ((drLanCaixaGeral("Ic_Conciliado") Is DBNull.Value) = False) Then
                        .IcConciliado = drLanCaixaGeral("Ic_Conciliado")
                    Else
                        .IcConciliado = False
                    End If
                    If ((drLanCaixaGeral("Ic_LancamentoFeitoPeloSistema") Is DBNull.Value) = False) Then
                        .IcLancamentoFeitoPeloSistema = drLanCaixaGeral("Ic_LancamentoFeitoPeloSistema")
                    Else
                        .IcLancamentoFeitoPeloSistema = False
                    End If
                    If ((drLanCaixaGeral("Ic_Sincronizado") Is DBNull.Value) = False) Then
                        .IcSincronizado = drLanCaixaGeral("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If ((drLanCaixaGeral("No_LancamentoCaixaGeral") Is DBNull.Value) = False) Then
                        .NoLancamentoCaixaGeral = drLanCaixaGeral("No_LancamentoCaixaGeral")
                    Else
                        .NoLancamentoCaixaGeral = 0
                    End If
                    If ((drLanCaixaGeral("No_SequenciaLancamentoCaixa") Is DBNull.Value) = False) Then
                        .NoSequenciaLancamentoCaixa = drLanCaixaGeral("No_SequenciaLancamentoCaixa")
                    Else
                        .NoSequenciaLancamentoCaixa = 0
                    End If
                    If ((drLanCaixaGeral("Vl_Lancamento") Is DBNull.Value) = False) Then
                        .VlLancamento = drLanCaixaGeral("Vl_Lancamento")
                    Else
                        .VlLancamento = 0.00
                    End If
                    If ((drLanCaixaGeral("Vl_Saldo") Is DBNull.Value) = False) Then
                        .VlSaldo = drLanCaixaGeral("Vl_Saldo")
                    Else
                        .VlSaldo = 0.00
                    End If
                    ' The opening description is read from the result set next to the entry's own
                    ' columns.
                    If ((drLanCaixaGeral("Ds_Abertura") Is DBNull.Value) = False) Then
                        .DsAbertura = drLanCaixaGeral("Ds_Abertura")
                    Else
                        .DsAbertura = String.Empty
                    End If
                    If ((drLanCaixaGeral("No_Sequencial") Is DBNull.Value) = False) Then
                        .NoSequencial = drLanCaixaGeral("No_Sequencial")
                    Else
                        .NoSequencial = String.Empty
                    End If
                    If ((drLanCaixaGeral("No_CheckSum") Is DBNull.Value) = False) Then
                        .NoCheckSum = drLanCaixaGeral("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                LanCaixaGeralBO = resLanCaixaGeral
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If drLanCaixaGeral IsNot Nothing Then
                drLanCaixaGeral.Close()
            End If
        End Try
        Return LanCaixaGeralBO
    End Function

    ''' <summary>
    ''' Lists the entries for the two keys. There is no zero-key check, so a 0 entry number is
    ''' forwarded as it is.
    ''' </summary>
    Friend Function _consultarLanCaixaGeral(CdPessoaUsuaria As Integer, NoLancamentoCaixaGeral As Integer) As List(Of LanCaixaGeralBO)
        Dim LanCaixaGeralDAO As ILanCaixaGeralDAL = FabricaDeDados.FabricarLanCaixaGeralDAL()
        Dim drLanCaixaGeral As Data.Common.DbDataReader = Nothing
        Dim ListLanCaixaGeralBO As New List(Of LanCaixaGeralBO)
        Dim LanCaixaGeralBO As LanCaixaGeralBO

        Try

            ' Every call passes a fixed 0, the user, four Nothing values, -1 and the entry number.
            ' Only the user and the entry number vary.
            drLanCaixaGeral = LanCaixaGeralDAO._consultar(Me.BDados, 0, CdPessoaUsuaria, Nothing, Nothing, Nothing, Nothing, -1, NoLancamentoCaixaGeral)

            Do While drLanCaixaGeral.Read
                LanCaixaGeralBO = New LanCaixaGeralBO(Me.BDados)
                With LanCaixaGeralBO
                    ' Same mapping as _obterLanCaixaGeral; keep the two in step.
                    If ((drLanCaixaGeral("Cd_Caixa") Is DBNull.Value) = False) Then
                        .CdCaixa = drLanCaixaGeral("Cd_Caixa")
                    Else
                        .CdCaixa = 0
                    End If
                    If ((drLanCaixaGeral("Cd_PessoaUsuaria") Is DBNull.Value) = False) Then
                        .CdPessoaUsuaria = drLanCaixaGeral("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If ((drLanCaixaGeral("Ds_Historico") Is DBNull.Value) = False) Then
                        .DsHistorico = drLanCaixaGeral("Ds_Historico")
                    Else
                        .DsHistorico = String.Empty
                    End If
                    If ((drLanCaixaGeral("Dt_Conciliacao") Is DBNull.Value) = False) Then
                        .DtConciliacao = drLanCaixaGeral("Dt_Conciliacao")
                    Else
                        .DtConciliacao = Nothing
                    End If
                    If ((drLanCaixaGeral("Dt_Lancamento") Is DBNull.Value) = False) Then
                        .DtLancamento = drLanCaixaGeral("Dt_Lancamento")
                    Else
                        .DtLancamento = Nothing
                    End If
                    If ((drLanCaixaGeral("Ic_Conciliado") Is DBNull.Value) = False) Then
                        .IcConciliado = drLanCaixaGeral("Ic_Conciliado")
                    Else
                        .IcConciliado = False
                    End If
                    If ((drLanCaixaGeral("Ic_LancamentoFeitoPeloSistema") Is DBNull.Value) = False) Then
                        .IcLancamentoFeitoPeloSistema = drLanCaixaGeral("Ic_LancamentoFeitoPeloSistema")
                    Else
                        .IcLancamentoFeitoPeloSistema = False
                    End If
                    If ((drLanCaixaGeral("Ic_Sincronizado") Is DBNull.Value) = False) Then
                        .IcSincronizado = drLanCaixaGeral("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If ((drLanCaixaGeral("No_LancamentoCaixaGeral") Is DBNull.Value) = False) Then
                        .NoLancamentoCaixaGeral = drLanCaixaGeral("No_LancamentoCaixaGeral")
                    Else
                        .NoLancamentoCaixaGeral = 0
                    End If
                    If ((drLanCaixaGeral("No_SequenciaLancamentoCaixa") Is DBNull.Value) = False) Then
                        .NoSequenciaLancamentoCaixa = drLanCaixaGeral("No_SequenciaLancamentoCaixa")
                    Else
                        .NoSequenciaLancamentoCaixa = 0
                    End If
                    If ((drLanCaixaGeral("Vl_Lancamento") Is DBNull.Value) = False) Then
                        .VlLancamento = drLanCaixaGeral("Vl_Lancamento")
                    Else
                        .VlLancamento = 0.00
                    End If
                    If ((drLanCaixaGeral("Vl_Saldo") Is DBNull.Value) = False) Then
                        .VlSaldo = drLanCaixaGeral("Vl_Saldo")
                    Else
                        .VlSaldo = 0.00
                    End If
                    If ((drLanCaixaGeral("Ds_Abertura") Is DBNull.Value) = False) Then
                        .DsAbertura = drLanCaixaGeral("Ds_Abertura")
                    Else
                        .DsAbertura = String.Empty
                    End If
                    If ((drLanCaixaGeral("No_Sequencial") Is DBNull.Value) = False) Then
                        .NoSequencial = drLanCaixaGeral("No_Sequencial")
                    Else
                        .NoSequencial = String.Empty
                    End If
                    If ((drLanCaixaGeral("No_CheckSum") Is DBNull.Value) = False) Then
                        .NoCheckSum = drLanCaixaGeral("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ListLanCaixaGeralBO.Add(LanCaixaGeralBO)

            Loop

        Catch ex As Exception
            Throw ex
        Finally
            If drLanCaixaGeral IsNot Nothing Then
                drLanCaixaGeral.Close()
            End If
        End Try
        Return ListLanCaixaGeralBO
    End Function

#End Region
#Region "Adm"
#Region "ProcessoNegociaçãoFornecedor"
#End Region
#End Region


    ''' <summary>
    ''' Turns each bank-statement line into a reconciled, paid expense. For each line it records a
    ''' reconciliation, stamps the statement line with it, and inserts an expense with one item, a
    ''' payment, a bank entry and two link records. The links tie the payment to the bank entry and
    ''' to the expense. Each line runs in its own RequiresNew transaction, so lines before a failing
    ''' one stay committed. Returns True when every line succeeds, including an empty list, returns
    ''' False when an ErroValidacaoException stops the loop, and rethrows anything else.
    ''' </summary>
    Public Function IncluirDespesaDoExtratoOFX(CdFornecedor As Integer, CdTipoDocumentoDespesa As Integer, CdCentroDeResultado As Integer, CdContaGerencial As Integer, ListExtratoOFXBO As List(Of ExtratoOFXBO)) As Boolean
        Try

            For Each ExtratoOFXBO In ListExtratoOFXBO

                ' Declared inside the loop, so ids from one line never carry into the next.
                Dim CdPagamento As Integer = 0
                Dim NoLanCcBancaria As Integer = 0
                Dim NoDespesa As Integer = 0
                Dim CdConciliacaoOFX As Integer = 0
                Dim CdSeqDespesa As Integer

                ' One scope per statement line: a failure rolls back only the current line's
                ' records.
                Using TS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                    ' Opened inside the scope and closed after the scope at the end of each
                    ' iteration.
                    Me.BDados.AbrirConexao()

                    With New ConciliacaoOFXBO(Me.BDados)
                        ' The owner and user codes come from Contexto, not from this object's
                        ' usuarioVO.
                        .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                        .CdUsuario = Contexto.CdUsuario
                        ' Now.Date keeps the date part only, with the time set to midnight.
                        .DtAtualizacao = Now.Date
                        .NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao
                        ' The value _incluir returns is taken as the new reconciliation id; 0 or
                        ' below is treated as a failure just below.
                        CdConciliacaoOFX = ._incluir
                    End With

                    ' Throwing inside the scope skips TS.Complete, so nothing from this line is
                    ' committed. The exception is a plain Exception, so it is rethrown rather than
                    ' turned into False.
                    If CdConciliacaoOFX <= 0 Then
                        Throw New Exception("Falha ao incluir a Conciliação. ")
                    End If
                    'atualizado o id da conciliação no extrato
                    With ExtratoOFXBO
                        ' Reloads the statement line before testing it, so a line that was
                        ' reconciled after the list was built is still caught.
                        ._consultar()

                        ' A line that already carries a reconciliation id aborts the whole call,
                        ' while lines processed before it stay committed.
                        If .CdConciliacaoOFX > 0 Then
                            Throw New Exception("ExtratoOFX já conciliado. Falha ao alterar o lançamento do extrato para conciliado. ")
                        End If

                        .CdConciliacaoOFX = CdConciliacaoOFX
                        ._alterar()
                    End With

                    'incluido uma nova despesa com o historico do extrato
                    Dim DespesaBO = New DespesaBO(Me.BDados)
                    With DespesaBO
                        ' A supplier of 0 or less leaves CdFornecedor at the BO's default. The
                        ' payment and the bank entry below receive CdFornecedor as given,
                        ' including 0.
                        If CdFornecedor > 0 Then
                            .CdFornecedor = CdFornecedor
                        End If
                        .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                        .CdTipoDocumentoDespesa = CdTipoDocumentoDespesa
                        .DsDespesa = ExtratoOFXBO.DsHistorico
                        .DtInclusao = Now.Date
                        .DtLancamento = ExtratoOFXBO.DtTransacao
                        .DtPagamento = ExtratoOFXBO.DtTransacao
                        .IcLancamentoFeitoPeloSistema = False
                        .IcSincronizado = False
                        .NoTipoDespesa = 1 'Sempre "Dinheiro", a pedido do cliente (antes era "Débito em conta")
                        ' The sign is flipped for the expense and its item. A statement amount of
                        ' -150.00 gives a total of 150.00, while the payment and the bank entry
                        ' below keep -150.00.
                        .VlTotal = ExtratoOFXBO.VlTransacao * -1
                        .NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao
                        ' _incluir returns the expense number used later for the payment link.
                        ' CdSeqDespesa is read from the BO after the insert and keys the item
                        ' below.
                        NoDespesa = ._incluir
                        CdSeqDespesa = .CdSeqDespesa
                    End With

                    ' Checked after CdSeqDespesa has been read but before the item insert uses it.
                    If NoDespesa <= 0 Then
                        Throw New Exception("Falha ao incluir a despesa. ")
                    End If

                    'incluido a conta gerencial na nova despesa com o historico do extrato e a conta gerencial selecionado na view
                    With New ItemDespesaBO(Me.BDados)
                        ' The centre and account codes come from the caller, so every line in the
                        ' list gets the same pair.
                        .CdCentroDeResultado = CdCentroDeResultado
                        .CdContaGerencial = CdContaGerencial
                        .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                        .CdSeqDespesa = CdSeqDespesa
                        .IcSincronizado = False
                        .NmHistoricoComplementar = ExtratoOFXBO.DsHistorico
                        ' Always item 1, since each new expense here gets exactly one item.
                        .NoItemDespesa = 1
                        .VlLancamento = ExtratoOFXBO.VlTransacao * -1
                        .NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao
                        ._incluir()
                    End With

                    'incluido um pagamento com os dados do extrato  

                    With New PagamentoBO(Me.BDados)
                        .CdAgencia = ExtratoOFXBO.CdAgencia
                        .CdBanco = ExtratoOFXBO.CdBanco
                        .CdConta = ExtratoOFXBO.CdConta
                        .CdPessoa = CdFornecedor
                        .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                        .CdTipoLanCCBancaria = 49 '49=Débito em Conta
                        .DsHistorico = ExtratoOFXBO.DsHistorico
                        .DtPagamento = ExtratoOFXBO.DtTransacao
                        .IcConciliado = 1 'Sim 
                        .IcSincronizado = False
                        .IdLancamento = ExtratoOFXBO.NoDocumento
                        .NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao
                        ' Still 0 at this point, because the bank entry is inserted only after the
                        ' payment. The two are tied together afterwards through
                        ' PagamentoPorLanCcBancariaBO.
                        .NoLanCcBancaria = NoLanCcBancaria
                        .NoPagamentoDe = 2 'De despesa
                        .NoPagamentoPor = 1 'Por lançamento bancário
                        ' VlPagamento and VlPrincipal both take the statement amount unchanged,
                        ' with no sign flip.
                        .VlPagamento = ExtratoOFXBO.VlTransacao
                        .VlPrincipal = ExtratoOFXBO.VlTransacao
                        ' The payment id feeds the bank entry and both link records below; 0 or
                        ' below aborts the line.
                        CdPagamento = ._incluir
                    End With

                    If CdPagamento <= 0 Then
                        Throw New Exception("Falha ao incluir o pagamento. ")
                    End If


                    'Incluido um lancamento bancário com os dados do extrato
                    With New LanCcBancariaBO(Me.BDados)

                        .CdAgencia = ExtratoOFXBO.CdAgencia
                        .CdBanco = ExtratoOFXBO.CdBanco
                        .CdConta = ExtratoOFXBO.CdConta
                        ' The bank entry carries both the reconciliation id and the payment id,
                        ' tying it to the two records created earlier for this line.
                        .CdConciliacaoOFX = CdConciliacaoOFX
                        .CdPagamento = CdPagamento
                        .CdPessoa = CdFornecedor
                        .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                        .CdTipoLanCCBancaria = 49 'Débito em Conta
                        .DsHistorico = ExtratoOFXBO.DsHistorico
                        .DtLanPrevisto = ExtratoOFXBO.DtTransacao
                        .DtLanRealizado = ExtratoOFXBO.DtTransacao
                        ' Stored as reconciled from the start, matching the flag set on the
                        ' payment.
                        .IcConciliado = True
                        .IcLancamentoFeitoPeloSistema = False
                        .IcSincronizado = False
                        .IdLancamento = ExtratoOFXBO.NoDocumento
                        .NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao
                        .VlLancamento = ExtratoOFXBO.VlTransacao
                        ' Its number feeds the link between payment and bank entry.
                        NoLanCcBancaria = ._incluir
                    End With

                    If NoLanCcBancaria <= 0 Then
                        Throw New Exception("Falha ao incluir o lançamento bancário. ")
                    End If

                    ' Links the payment and the bank entry now that both ids exist.
                    With New PagamentoPorLanCcBancariaBO(Me.BDados)
                        .CdPagamento = CdPagamento
                        .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                        .DtLanPrevisto = ExtratoOFXBO.DtTransacao
                        .IcSincronizado = False
                        .NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao
                        .NoLanCcBancaria = NoLanCcBancaria
                        ._incluir()
                    End With


                    ' Links the payment to the expense number returned by the expense insert.
                    With New PagamentoDeDespesaBO(Me.BDados)
                        .CdPagamento = CdPagamento
                        .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                        .IcSincronizado = False
                        .NoDespesa = NoDespesa
                        .NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao
                        ._incluir()
                    End With


                    ' Commits this line's seven inserts and the statement update together when the
                    ' Using block ends.
                    TS.Complete()

                End Using
                ' Closed after the scope is disposed, so the next line opens a fresh connection
                ' inside its own scope.
                Me.BDados.FecharConexao()

            Next

        Catch ex As ErroValidacaoException
            ' A validation failure ends the loop and reports False. Lines processed before it
            ' remain committed, and the failing line is rolled back.
            Return False
        Catch ex As Exception
            Throw ex
        Finally
            ' Also runs after a return of False or a rethrow. Closing again after the per-line
            ' close is part of the normal path.
            Me.BDados.FecharConexao()
        End Try

        ' Reached only when every line has completed.
        Return True
    End Function


End Class
