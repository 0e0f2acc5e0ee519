' Loads and stores MapaResumoECFBO records for one user through a BancoDeDados object chosen when
' the instance is built. Reads get an IMapaResumoECFDAL from FabricaDeDados and take a
' DbDataReader from it. Each row is copied column by column into a new MapaResumoECFBO, with
' DBNull turned into 0, False, Nothing or String.Empty. Writes hand the shared BancoDeDados to
' each business object through DefinirBDados and let that object's own _salvar, _incluir, _alterar
' or _excluir do the work; the Salvar and Excluir overloads do this inside a new TransactionScope.
' Every operation calls _acessoPermitido first, and the public methods open and close the
' connection themselves, while the Friend _consultar and _obter leave the connection to their
' caller.
Imports System.Transactions
Imports BriviLio.Valor.Comum
Imports System.Data.Common

''' <summary>
''' Each instance is tied to one BancoDeDados and one UsuarioVO for its whole life. Only the
''' constructors set them and they are exposed read-only, so every query and save made through one
''' instance uses the same database object and the same user.
''' </summary>
Public Class MapaResumoECFBP

    ''' <summary>
    ''' The one database object of this instance: methods open and close its connection, pass it to
    ''' the DAL, and bind it into every MapaResumoECFBO they create, load or write.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Read only by _acessoPermitido, through the usuarioVO property, to resolve the current user
    ''' before each operation.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' Always throws ContrutorBPSemModuloException, so an instance cannot be created without a
    ''' module and a user.
    ''' </summary>
    Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe MapaResumoECFBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a fresh BancoDeDados for the given module, passing that same module and an empty
    ''' string as the second argument. ByRef makes no difference to the caller here because neither
    ''' parameter is reassigned.
    ''' </summary>
    Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)

        ' Only the eleven ModuloSistema values listed below assign _BDados. Any other value leaves
        ' it Nothing, and the first call that reaches BDados.AbrirConexao would then raise a
        ' NullReferenceException.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Caixa_ECF
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Caixa_ECF, "")
            Case Enumerador.ModuloSistema.Contabil
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Contabil, "")
            Case Enumerador.ModuloSistema.CRM
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CRM, "")
            Case Enumerador.ModuloSistema.Estoque
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Estoque, "")
            Case Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")
            Case Enumerador.ModuloSistema.NFE_CLIENTE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFE_CLIENTE, "")
            Case Enumerador.ModuloSistema.Serro
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Serro, "")
            Case Enumerador.ModuloSistema.SincronismoCaixa_ECF
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SincronismoCaixa_ECF, "")
            Case Enumerador.ModuloSistema.SincronismoVendas
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SincronismoVendas, "")
            Case Enumerador.ModuloSistema.Fiscal
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Fiscal, "")
            Case Enumerador.ModuloSistema.BackOffice
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.BackOffice, "")
        End Select

        ' Stored as given; _acessoPermitido later passes it to Contexto._obterUsuario together
        ' with BDados.
        _usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Friend constructor for code in the same assembly that already holds a BancoDeDados. This
    ''' instance then works on that same object, so opening and closing its connection here also
    ''' changes the state the caller sees on it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Every method reads the database object through this property rather than through the field,
    ''' so both always refer to what the constructor stored.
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


    Public Event AndamentoMapaResumoECF(ByVal DsAndamento As String)

    ''' <summary>
    ''' Omitted optional filters arrive as their type defaults: 0 for CdPessoaUsuaria, NoImpressora
    ''' and QtContReducoes, and DateTime.MinValue for both dates. They are passed unchanged to the
    ''' DAL's _consultar, which decides how they filter. For example, Consultar(NoImpressora:=2)
    ''' sends BDados, 0, MinValue, MinValue, 2, 0. The result holds one MapaResumoECFBO per row in
    ''' reader order, or is empty when nothing matches.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal DtMovimentoInicial As DateTime = Nothing, Optional ByVal DtMovimentoFinal As DateTime = Nothing, Optional ByVal NoImpressora As Byte = Nothing, Optional ByVal QtContReducoes As Integer = Nothing) As List(Of MapaResumoECFBO)
        ' The DAL is asked for on every call and kept only in this local variable; nothing is
        ' cached between calls.
        Dim MapaResumoECFDAL As IMapaResumoECFDAL = FabricaDeDados.FabricarMapaResumoECFDAL()
        ' Starts as Nothing so the Finally block can tell whether the DAL call returned a reader
        ' before a failure.
        Dim Reader As DbDataReader = Nothing
        ' Created before the Try, so the method never returns Nothing; a query without rows
        ' returns this empty list.
        Dim ListaMapaResumoECF As New List(Of MapaResumoECFBO)
        Try
            ' Opened first so that both the permission check, which passes BDados to
            ' Contexto._obterUsuario, and the DAL query run with the connection open.
            Me.BDados.AbrirConexao()
            ' With the _acessoPermitido shown below, "Consultar" yields True, so this throw is not
            ' reached. A refusal would come instead as an exception raised inside _acessoPermitido
            ' itself.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The reader must contain every column named below. Indexing a DbDataReader by a name
            ' it lacks throws IndexOutOfRangeException, which aborts the whole query rather than
            ' skipping that field.
            Reader = MapaResumoECFDAL._consultar(Me.BDados, CdPessoaUsuaria, DtMovimentoInicial, DtMovimentoFinal, NoImpressora, QtContReducoes)
            ' Read moves forward one row per pass and returns False after the last row, which ends
            ' the loop.
            While Reader.Read
                ' Each row gets its own business object built with the same BDados, so a later
                ' Salvar, Alterar or Excluir on it works through this instance's database object.
                Dim _MapaResumoECF As New BriviLio.Valor.MapaResumoECFBO(Me.BDados)
                With _MapaResumoECF
                    ' Every column follows one pattern. A DBNull value becomes a default: 0 for
                    ' numbers, Nothing for dates, False for the flag and String.Empty for
                    ' descriptions. Any other value is assigned as returned and converted
                    ' implicitly to the property's type. A value that cannot convert, such as text
                    ' in a numeric column, throws InvalidCastException and ends the query.
                    If Not Reader("Al_T01") Is System.DBNull.Value Then .AlT01 = Reader("Al_T01") Else .AlT01 = 0
                    If Not Reader("Al_T02") Is System.DBNull.Value Then .AlT02 = Reader("Al_T02") Else .AlT02 = 0
                    If Not Reader("Al_T03") Is System.DBNull.Value Then .AlT03 = Reader("Al_T03") Else .AlT03 = 0
                    If Not Reader("Al_T04") Is System.DBNull.Value Then .AlT04 = Reader("Al_T04") Else .AlT04 = 0
                    If Not Reader("Al_T05") Is System.DBNull.Value Then .AlT05 = Reader("Al_T05") Else .AlT05 = 0
                    If Not Reader("Al_T06") Is System.DBNull.Value Then .AlT06 = Reader("Al_T06") Else .AlT06 = 0
                    If Not Reader("Al_T07") Is System.DBNull.Value Then .AlT07 = Reader("Al_T07") Else .AlT07 = 0
                    If Not Reader("Al_T08") Is System.DBNull.Value Then .AlT08 = Reader("Al_T08") Else .AlT08 = 0
                    If Not Reader("Al_T09") Is System.DBNull.Value Then .AlT09 = Reader("Al_T09") Else .AlT09 = 0
                    If Not Reader("Al_T10") Is System.DBNull.Value Then .AlT10 = Reader("Al_T10") Else .AlT10 = 0
                    If Not Reader("Al_T11") Is System.DBNull.Value Then .AlT11 = Reader("Al_T11") Else .AlT11 = 0
                    If Not Reader("Al_T12") Is System.DBNull.Value Then .AlT12 = Reader("Al_T12") Else .AlT12 = 0
                    If Not Reader("Al_T13") Is System.DBNull.Value Then .AlT13 = Reader("Al_T13") Else .AlT13 = 0
                    If Not Reader("Al_T14") Is System.DBNull.Value Then .AlT14 = Reader("Al_T14") Else .AlT14 = 0
                    If Not Reader("Al_T15") Is System.DBNull.Value Then .AlT15 = Reader("Al_T15") Else .AlT15 = 0
                    If Not Reader("Al_T16") Is System.DBNull.Value Then .AlT16 = Reader("Al_T16") Else .AlT16 = 0
                    If Not Reader("Al_T17") Is System.DBNull.Value Then .AlT17 = Reader("Al_T17") Else .AlT17 = 0
                    If Not Reader("Al_T18") Is System.DBNull.Value Then .AlT18 = Reader("Al_T18") Else .AlT18 = 0
                    If Not Reader("Al_T19") Is System.DBNull.Value Then .AlT19 = Reader("Al_T19") Else .AlT19 = 0
                    If Not Reader("Al_T20") Is System.DBNull.Value Then .AlT20 = Reader("Al_T20") Else .AlT20 = 0
                    ' A null user code is stored as 0, so after loading, such a row cannot be told
                    ' apart from one whose code really is 0.
                    If Not Reader("Cd_PessoaUsuaria") Is System.DBNull.Value Then .CdPessoaUsuaria = Reader("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    ' A null date is stored as Nothing. For a DateTime property that is
                    ' DateTime.MinValue, which is the value to test for afterwards.
                    If Not Reader("Dt_EmissaoReducaoZ") Is System.DBNull.Value Then .DtEmissaoReducaoZ = Reader("Dt_EmissaoReducaoZ") Else .DtEmissaoReducaoZ = Nothing
                    If Not Reader("Dt_Movimento") Is System.DBNull.Value Then .DtMovimento = Reader("Dt_Movimento") Else .DtMovimento = Nothing
                    ' A null flag reads as False, so the loaded object reports the row as not
                    ' synchronised.
                    If Not Reader("Ic_Sincronizado") Is System.DBNull.Value Then .IcSincronizado = Reader("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not Reader("No_Checksum") Is System.DBNull.Value Then .NoCheckSum = Reader("No_Checksum") Else .NoCheckSum = 0
                    If Not Reader("No_ContadorReinicioDeOperacao") Is System.DBNull.Value Then .NoContadorReinicioDeOperacao = Reader("No_ContadorReinicioDeOperacao") Else .NoContadorReinicioDeOperacao = 0
                    If Not Reader("No_CupomFiscalFinal") Is System.DBNull.Value Then .NoCupomFiscalFinal = Reader("No_CupomFiscalFinal") Else .NoCupomFiscalFinal = 0
                    If Not Reader("No_CupomFiscalInicial") Is System.DBNull.Value Then .NoCupomFiscalInicial = Reader("No_CupomFiscalInicial") Else .NoCupomFiscalInicial = 0
                    If Not Reader("No_Impressora") Is System.DBNull.Value Then .NoImpressora = Reader("No_Impressora") Else .NoImpressora = 0
                    If Not Reader("No_OrdemUsuario") Is System.DBNull.Value Then .NoOrdemUsuario = Reader("No_OrdemUsuario") Else .NoOrdemUsuario = 0
                    If Not Reader("Qt_ContOperacoes") Is System.DBNull.Value Then .QtContOperacoes = Reader("Qt_ContOperacoes") Else .QtContOperacoes = 0
                    If Not Reader("Qt_ContReducoes") Is System.DBNull.Value Then .QtContReducoes = Reader("Qt_ContReducoes") Else .QtContReducoes = 0
                    ' Tp_T01 to Tp_T20 map one to one onto TpT01 to TpT20, with null becoming 0,
                    ' in the same way as the Al_T group above and the Vl_T group below.
                    If Not Reader("Tp_T01") Is System.DBNull.Value Then .TpT01 = Reader("Tp_T01") Else .TpT01 = 0
                    If Not Reader("Tp_T02") Is System.DBNull.Value Then .TpT02 = Reader("Tp_T02") Else .TpT02 = 0
                    If Not Reader("Tp_T03") Is System.DBNull.Value Then .TpT03 = Reader("Tp_T03") Else .TpT03 = 0
                    If Not Reader("Tp_T04") Is System.DBNull.Value Then .TpT04 = Reader("Tp_T04") Else .TpT04 = 0
                    If Not Reader("Tp_T05") Is System.DBNull.Value Then .TpT05 = Reader("Tp_T05") Else .TpT05 = 0
                    If Not Reader("Tp_T06") Is System.DBNull.Value Then .TpT06 = Reader("Tp_T06") Else .TpT06 = 0
                    If Not Reader("Tp_T07") Is System.DBNull.Value Then .TpT07 = Reader("Tp_T07") Else .TpT07 = 0
                    If Not Reader("Tp_T08") Is System.DBNull.Value Then .TpT08 = Reader("Tp_T08") Else .TpT08 = 0
                    If Not Reader("Tp_T09") Is System.DBNull.Value Then .TpT09 = Reader("Tp_T09") Else .TpT09 = 0
                    If Not Reader("Tp_T10") Is System.DBNull.Value Then .TpT10 = Reader("Tp_T10") Else .TpT10 = 0
                    If Not Reader("Tp_T11") Is System.DBNull.Value Then .TpT11 = Reader("Tp_T11") Else .TpT11 = 0
                    If Not Reader("Tp_T12") Is System.DBNull.Value Then .TpT12 = Reader("Tp_T12") Else .TpT12 = 0
                    If Not Reader("Tp_T13") Is System.DBNull.Value Then .TpT13 = Reader("Tp_T13") Else .TpT13 = 0
                    If Not Reader("Tp_T14") Is System.DBNull.Value Then .TpT14 = Reader("Tp_T14") Else .TpT14 = 0
                    If Not Reader("Tp_T15") Is System.DBNull.Value Then .TpT15 = Reader("Tp_T15") Else .TpT15 = 0
                    If Not Reader("Tp_T16") Is System.DBNull.Value Then .TpT16 = Reader("Tp_T16") Else .TpT16 = 0
                    If Not Reader("Tp_T17") Is System.DBNull.Value Then .TpT17 = Reader("Tp_T17") Else .TpT17 = 0
                    If Not Reader("Tp_T18") Is System.DBNull.Value Then .TpT18 = Reader("Tp_T18") Else .TpT18 = 0
                    If Not Reader("Tp_T19") Is System.DBNull.Value Then .TpT19 = Reader("Tp_T19") Else .TpT19 = 0
                    If Not Reader("Tp_T20") Is System.DBNull.Value Then .TpT20 = Reader("Tp_T20") Else .TpT20 = 0
                    ' The Vl_ amounts default to 0, so arithmetic on a loaded object never meets a
                    ' missing value. For example, Vl_GTotalFinal = 1500 with a null
                    ' Vl_GTotalInicial gives VlGTotalFinal - VlGTotalInicial = 1500 - 0 = 1500.
                    If Not Reader("Vl_Acrescimos") Is System.DBNull.Value Then .VlAcrescimos = Reader("Vl_Acrescimos") Else .VlAcrescimos = 0
                    If Not Reader("Vl_Cancelamentos") Is System.DBNull.Value Then .VlCancelamentos = Reader("Vl_Cancelamentos") Else .VlCancelamentos = 0
                    If Not Reader("Vl_Descontos") Is System.DBNull.Value Then .VlDescontos = Reader("Vl_Descontos") Else .VlDescontos = 0
                    If Not Reader("Vl_GTotalFinal") Is System.DBNull.Value Then .VlGTotalFinal = Reader("Vl_GTotalFinal") Else .VlGTotalFinal = 0
                    If Not Reader("Vl_GTotalInicial") Is System.DBNull.Value Then .VlGTotalInicial = Reader("Vl_GTotalInicial") Else .VlGTotalInicial = 0
                    If Not Reader("Vl_Isentas") Is System.DBNull.Value Then .VlIsentas = Reader("Vl_Isentas") Else .VlIsentas = 0
                    If Not Reader("Vl_NaoIncidencia") Is System.DBNull.Value Then .VlNaoIncidencia = Reader("Vl_NaoIncidencia") Else .VlNaoIncidencia = 0
                    If Not Reader("Vl_Servicos") Is System.DBNull.Value Then .VlServicos = Reader("Vl_Servicos") Else .VlServicos = 0
                    If Not Reader("Vl_SubTrib") Is System.DBNull.Value Then .VlSubTrib = Reader("Vl_SubTrib") Else .VlSubTrib = 0
                    If Not Reader("Vl_T01") Is System.DBNull.Value Then .VlT01 = Reader("Vl_T01") Else .VlT01 = 0
                    If Not Reader("Vl_T02") Is System.DBNull.Value Then .VlT02 = Reader("Vl_T02") Else .VlT02 = 0
                    If Not Reader("Vl_T03") Is System.DBNull.Value Then .VlT03 = Reader("Vl_T03") Else .VlT03 = 0
                    If Not Reader("Vl_T04") Is System.DBNull.Value Then .VlT04 = Reader("Vl_T04") Else .VlT04 = 0
                    If Not Reader("Vl_T05") Is System.DBNull.Value Then .VlT05 = Reader("Vl_T05") Else .VlT05 = 0
                    If Not Reader("Vl_T06") Is System.DBNull.Value Then .VlT06 = Reader("Vl_T06") Else .VlT06 = 0
                    If Not Reader("Vl_T07") Is System.DBNull.Value Then .VlT07 = Reader("Vl_T07") Else .VlT07 = 0
                    If Not Reader("Vl_T08") Is System.DBNull.Value Then .VlT08 = Reader("Vl_T08") Else .VlT08 = 0
                    If Not Reader("Vl_T09") Is System.DBNull.Value Then .VlT09 = Reader("Vl_T09") Else .VlT09 = 0
                    If Not Reader("Vl_T10") Is System.DBNull.Value Then .VlT10 = Reader("Vl_T10") Else .VlT10 = 0
                    If Not Reader("Vl_T11") Is System.DBNull.Value Then .VlT11 = Reader("Vl_T11") Else .VlT11 = 0
                    If Not Reader("Vl_T12") Is System.DBNull.Value Then .VlT12 = Reader("Vl_T12") Else .VlT12 = 0
                    If Not Reader("Vl_T13") Is System.DBNull.Value Then .VlT13 = Reader("Vl_T13") Else .VlT13 = 0
                    If Not Reader("Vl_T14") Is System.DBNull.Value Then .VlT14 = Reader("Vl_T14") Else .VlT14 = 0
                    If Not Reader("Vl_T15") Is System.DBNull.Value Then .VlT15 = Reader("Vl_T15") Else .VlT15 = 0
                    If Not Reader("Vl_T16") Is System.DBNull.Value Then .VlT16 = Reader("Vl_T16") Else .VlT16 = 0
                    If Not Reader("Vl_T17") Is System.DBNull.Value Then .VlT17 = Reader("Vl_T17") Else .VlT17 = 0
                    If Not Reader("Vl_T18") Is System.DBNull.Value Then .VlT18 = Reader("Vl_T18") Else .VlT18 = 0
                    If Not Reader("Vl_T19") Is System.DBNull.Value Then .VlT19 = Reader("Vl_T19") Else .VlT19 = 0
                    If Not Reader("Vl_T20") Is System.DBNull.Value Then .VlT20 = Reader("Vl_T20") Else .VlT20 = 0
                    ' Descriptions default to String.Empty rather than Nothing, so string members
                    ' can be called on them without a null test.
                    If Not Reader("Ds_T01") Is System.DBNull.Value Then .DsT01 = Reader("Ds_T01") Else .DsT01 = String.Empty
                    If Not Reader("Ds_T02") Is System.DBNull.Value Then .DsT02 = Reader("Ds_T02") Else .DsT02 = String.Empty
                    If Not Reader("Ds_T03") Is System.DBNull.Value Then .DsT03 = Reader("Ds_T03") Else .DsT03 = String.Empty
                    If Not Reader("Ds_T04") Is System.DBNull.Value Then .DsT04 = Reader("Ds_T04") Else .DsT04 = String.Empty
                    If Not Reader("Ds_T05") Is System.DBNull.Value Then .DsT05 = Reader("Ds_T05") Else .DsT05 = String.Empty
                    If Not Reader("Ds_T06") Is System.DBNull.Value Then .DsT06 = Reader("Ds_T06") Else .DsT06 = String.Empty
                    If Not Reader("Ds_T07") Is System.DBNull.Value Then .DsT07 = Reader("Ds_T07") Else .DsT07 = String.Empty
                    If Not Reader("Ds_T08") Is System.DBNull.Value Then .DsT08 = Reader("Ds_T08") Else .DsT08 = String.Empty
                    If Not Reader("Ds_T09") Is System.DBNull.Value Then .DsT09 = Reader("Ds_T09") Else .DsT09 = String.Empty
                    If Not Reader("Ds_T10") Is System.DBNull.Value Then .DsT10 = Reader("Ds_T10") Else .DsT10 = String.Empty
                    If Not Reader("Ds_T12") Is System.DBNull.Value Then .DsT12 = Reader("Ds_T12") Else .DsT12 = String.Empty
                    If Not Reader("Ds_T13") Is System.DBNull.Value Then .DsT13 = Reader("Ds_T13") Else .DsT13 = String.Empty
                    If Not Reader("Ds_T15") Is System.DBNull.Value Then .DsT15 = Reader("Ds_T15") Else .DsT15 = String.Empty
                    If Not Reader("Ds_T16") Is System.DBNull.Value Then .DsT16 = Reader("Ds_T16") Else .DsT16 = String.Empty
                    If Not Reader("Ds_T17") Is System.DBNull.Value Then .DsT17 = Reader("Ds_T17") Else .DsT17 = String.Empty
                    If Not Reader("Ds_T18") Is System.DBNull.Value Then .DsT18 = Reader("Ds_T18") Else .DsT18 = String.Empty
                    If Not Reader("Ds_T19") Is System.DBNull.Value Then .DsT19 = Reader("Ds_T19") Else .DsT19 = String.Empty
                    If Not Reader("Ds_T20") Is System.DBNull.Value Then .DsT20 = Reader("Ds_T20") Else .DsT20 = String.Empty


                    If Not Reader("No_CheckSum") Is System.DBNull.Value Then .NoCheckSum = Reader("No_CheckSum") Else .NoCheckSum = 0

                End With
                ' The object is added only after all its fields are set. An exception on any
                ' column leaves this row out and propagates, and the list built so far is
                ' discarded with the failed call.
                ListaMapaResumoECF.Add(_MapaResumoECF)
            End While
        Catch ex As System.Exception
            ' The exception reaches the caller only after the Finally block has closed the
            ' connection and the reader.
            Throw ex
        Finally
            ' Runs on success and on failure, including when AbrirConexao itself failed, so
            ' FecharConexao is also called for a connection that never opened.
            Me.BDados.FecharConexao()
            ' Reader is still Nothing when the failure happened before the DAL returned, so it is
            ' closed only if it was actually obtained.
            If Not (Reader Is Nothing) Then Reader.Close()
        End Try
        ' Reached only when no exception occurred; the list then holds every row the reader
        ' produced.
        Return ListaMapaResumoECF
    End Function

    ''' <summary>
    ''' Fetches at most one record by the four key values, which are passed through to the DAL's
    ''' _obter. It returns Nothing when the reader has no row. If several rows come back, only the
    ''' first is mapped and the rest are never read.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As DateTime, ByRef NoImpressora As Byte, ByRef QtContReducoes As Integer) As MapaResumoECFBO
        ' Rejects only the case where all four keys equal Nothing, that is 0, DateTime.MinValue, 0
        ' and 0; one non-default key is enough, so Obter(0, someDate, 0, 0) passes. The check sits
        ' before the Try, so no connection has been opened when it throws, and a plain Exception
        ' is raised rather than ErroGenericoException.
        If ((CdPessoaUsuaria = Nothing) And (DtMovimento = Nothing) And (NoImpressora = Nothing) And (QtContReducoes = Nothing)) Then Throw New Exception("Erro na consulta da MapaResumoECF, não foi informado o código para pesquisa")
        Dim MapaResumoECFDAL As IMapaResumoECFDAL = FabricaDeDados.FabricarMapaResumoECFDAL()
        Dim Reader As DbDataReader = Nothing
        ' Stays Nothing unless a row is read; that Nothing is the not-found result.
        Dim _MapaResumoECF As MapaResumoECFBO = Nothing
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The DAL receives the open BDados first, followed by the four keys in the same order
            ' as this method's parameters.
            Reader = MapaResumoECFDAL._obter(Me.BDados, CdPessoaUsuaria, DtMovimento, NoImpressora, QtContReducoes)
            ' If rather than While: only the first row is consumed.
            If Reader.Read Then
                ' Created only once a row exists, so a miss returns Nothing instead of an object
                ' full of defaults.
                _MapaResumoECF = New BriviLio.Valor.MapaResumoECFBO(Me.BDados)
                With _MapaResumoECF
                    ' Same columns and null defaults as in Consultar. Any change to a column name
                    ' or default has to be made in all four mapping blocks of this class, or
                    ' Consultar, Obter, _consultar and _obter will return differently filled
                    ' objects for the same row.
                    If Not Reader("Al_T01") Is System.DBNull.Value Then .AlT01 = Reader("Al_T01") Else .AlT01 = 0
                    If Not Reader("Al_T02") Is System.DBNull.Value Then .AlT02 = Reader("Al_T02") Else .AlT02 = 0
                    If Not Reader("Al_T03") Is System.DBNull.Value Then .AlT03 = Reader("Al_T03") Else .AlT03 = 0
                    If Not Reader("Al_T04") Is System.DBNull.Value Then .AlT04 = Reader("Al_T04") Else .AlT04 = 0
                    If Not Reader("Al_T05") Is System.DBNull.Value Then .AlT05 = Reader("Al_T05") Else .AlT05 = 0
                    If Not Reader("Al_T06") Is System.DBNull.Value Then .AlT06 = Reader("Al_T06") Else .AlT06 = 0
                    If Not Reader("Al_T07") Is System.DBNull.Value Then .AlT07 = Reader("Al_T07") Else .AlT07 = 0
                    If Not Reader("Al_T08") Is System.DBNull.Value Then .AlT08 = Reader("Al_T08") Else .AlT08 = 0
                    If Not Reader("Al_T09") Is System.DBNull.Value Then .AlT09 = Reader("Al_T09") Else .AlT09 = 0
                    If Not Reader("Al_T10") Is System.DBNull.Value Then .AlT10 = Reader("Al_T10") Else .AlT10 = 0
                    If Not Reader("Al_T11") Is System.DBNull.Value Then .AlT11 = Reader("Al_T11") Else .AlT11 = 0
                    If Not Reader("Al_T12") Is System.DBNull.Value Then .AlT12 = Reader("Al_T12") Else .AlT12 = 0
                    If Not Reader("Al_T13") Is System.DBNull.Value Then .AlT13 = Reader("Al_T13") Else .AlT13 = 0
                    If Not Reader("Al_T14") Is System.DBNull.Value Then .AlT14 = Reader("Al_T14") Else .AlT14 = 0
                    If Not Reader("Al_T15") Is System.DBNull.Value Then .AlT15 = Reader("Al_T15") Else .AlT15 = 0
                    If Not Reader("Al_T16") Is System.DBNull.Value Then .AlT16 = Reader("Al_T16") Else .AlT16 = 0
                    If Not Reader("Al_T17") Is System.DBNull.Value Then .AlT17 = Reader("Al_T17") Else .AlT17 = 0
                    If Not Reader("Al_T18") Is System.DBNull.Value Then .AlT18 = Reader("Al_T18") Else .AlT18 = 0
                    If Not Reader("Al_T19") Is System.DBNull.Value Then .AlT19 = Reader("Al_T19") Else .AlT19 = 0
                    If Not Reader("Al_T20") Is System.DBNull.Value Then .AlT20 = Reader("Al_T20") Else .AlT20 = 0
                    If Not Reader("Cd_PessoaUsuaria") Is System.DBNull.Value Then .CdPessoaUsuaria = Reader("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not Reader("Dt_EmissaoReducaoZ") Is System.DBNull.Value Then .DtEmissaoReducaoZ = Reader("Dt_EmissaoReducaoZ") Else .DtEmissaoReducaoZ = Nothing
                    If Not Reader("Dt_Movimento") Is System.DBNull.Value Then .DtMovimento = Reader("Dt_Movimento") Else .DtMovimento = Nothing
                    If Not Reader("Ic_Sincronizado") Is System.DBNull.Value Then .IcSincronizado = Reader("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not Reader("No_Checksum") Is System.DBNull.Value Then .NoCheckSum = Reader("No_Checksum") Else .NoCheckSum = 0
                    If Not Reader("No_ContadorReinicioDeOperacao") Is System.DBNull.Value Then .NoContadorReinicioDeOperacao = Reader("No_ContadorReinicioDeOperacao") Else .NoContadorReinicioDeOperacao = 0
                    If Not Reader("No_CupomFiscalFinal") Is System.DBNull.Value Then .NoCupomFiscalFinal = Reader("No_CupomFiscalFinal") Else .NoCupomFiscalFinal = 0
                    If Not Reader("No_CupomFiscalInicial") Is System.DBNull.Value Then .NoCupomFiscalInicial = Reader("No_CupomFiscalInicial") Else .NoCupomFiscalInicial = 0
                    If Not Reader("No_Impressora") Is System.DBNull.Value Then .NoImpressora = Reader("No_Impressora") Else .NoImpressora = 0
                    If Not Reader("No_OrdemUsuario") Is System.DBNull.Value Then .NoOrdemUsuario = Reader("No_OrdemUsuario") Else .NoOrdemUsuario = 0
                    If Not Reader("Qt_ContOperacoes") Is System.DBNull.Value Then .QtContOperacoes = Reader("Qt_ContOperacoes") Else .QtContOperacoes = 0
                    If Not Reader("Qt_ContReducoes") Is System.DBNull.Value Then .QtContReducoes = Reader("Qt_ContReducoes") Else .QtContReducoes = 0
                    If Not Reader("Tp_T01") Is System.DBNull.Value Then .TpT01 = Reader("Tp_T01") Else .TpT01 = 0
                    If Not Reader("Tp_T02") Is System.DBNull.Value Then .TpT02 = Reader("Tp_T02") Else .TpT02 = 0
                    If Not Reader("Tp_T03") Is System.DBNull.Value Then .TpT03 = Reader("Tp_T03") Else .TpT03 = 0
                    If Not Reader("Tp_T04") Is System.DBNull.Value Then .TpT04 = Reader("Tp_T04") Else .TpT04 = 0
                    If Not Reader("Tp_T05") Is System.DBNull.Value Then .TpT05 = Reader("Tp_T05") Else .TpT05 = 0
                    If Not Reader("Tp_T06") Is System.DBNull.Value Then .TpT06 = Reader("Tp_T06") Else .TpT06 = 0
                    If Not Reader("Tp_T07") Is System.DBNull.Value Then .TpT07 = Reader("Tp_T07") Else .TpT07 = 0
                    If Not Reader("Tp_T08") Is System.DBNull.Value Then .TpT08 = Reader("Tp_T08") Else .TpT08 = 0
                    If Not Reader("Tp_T09") Is System.DBNull.Value Then .TpT09 = Reader("Tp_T09") Else .TpT09 = 0
                    If Not Reader("Tp_T10") Is System.DBNull.Value Then .TpT10 = Reader("Tp_T10") Else .TpT10 = 0
                    If Not Reader("Tp_T11") Is System.DBNull.Value Then .TpT11 = Reader("Tp_T11") Else .TpT11 = 0
                    If Not Reader("Tp_T12") Is System.DBNull.Value Then .TpT12 = Reader("Tp_T12") Else .TpT12 = 0
                    If Not Reader("Tp_T13") Is System.DBNull.Value Then .TpT13 = Reader("Tp_T13") Else .TpT13 = 0
                    If Not Reader("Tp_T14") Is System.DBNull.Value Then .TpT14 = Reader("Tp_T14") Else .TpT14 = 0
                    If Not Reader("Tp_T15") Is System.DBNull.Value Then .TpT15 = Reader("Tp_T15") Else .TpT15 = 0
                    If Not Reader("Tp_T16") Is System.DBNull.Value Then .TpT16 = Reader("Tp_T16") Else .TpT16 = 0
                    If Not Reader("Tp_T17") Is System.DBNull.Value Then .TpT17 = Reader("Tp_T17") Else .TpT17 = 0
                    If Not Reader("Tp_T18") Is System.DBNull.Value Then .TpT18 = Reader("Tp_T18") Else .TpT18 = 0
                    If Not Reader("Tp_T19") Is System.DBNull.Value Then .TpT19 = Reader("Tp_T19") Else .TpT19 = 0
                    If Not Reader("Tp_T20") Is System.DBNull.Value Then .TpT20 = Reader("Tp_T20") Else .TpT20 = 0
                    If Not Reader("Vl_Acrescimos") Is System.DBNull.Value Then .VlAcrescimos = Reader("Vl_Acrescimos") Else .VlAcrescimos = 0
                    If Not Reader("Vl_Cancelamentos") Is System.DBNull.Value Then .VlCancelamentos = Reader("Vl_Cancelamentos") Else .VlCancelamentos = 0
                    If Not Reader("Vl_Descontos") Is System.DBNull.Value Then .VlDescontos = Reader("Vl_Descontos") Else .VlDescontos = 0
                    If Not Reader("Vl_GTotalFinal") Is System.DBNull.Value Then .VlGTotalFinal = Reader("Vl_GTotalFinal") Else .VlGTotalFinal = 0
                    If Not Reader("Vl_GTotalInicial") Is System.DBNull.Value Then .VlGTotalInicial = Reader("Vl_GTotalInicial") Else .VlGTotalInicial = 0
                    If Not Reader("Vl_Isentas") Is System.DBNull.Value Then .VlIsentas = Reader("Vl_Isentas") Else .VlIsentas = 0
                    If Not Reader("Vl_NaoIncidencia") Is System.DBNull.Value Then .VlNaoIncidencia = Reader("Vl_NaoIncidencia") Else .VlNaoIncidencia = 0
                    If Not Reader("Vl_Servicos") Is System.DBNull.Value Then .VlServicos = Reader("Vl_Servicos") Else .VlServicos = 0
                    If Not Reader("Vl_SubTrib") Is System.DBNull.Value Then .VlSubTrib = Reader("Vl_SubTrib") Else .VlSubTrib = 0
                    If Not Reader("Vl_T01") Is System.DBNull.Value Then .VlT01 = Reader("Vl_T01") Else .VlT01 = 0
                    If Not Reader("Vl_T02") Is System.DBNull.Value Then .VlT02 = Reader("Vl_T02") Else .VlT02 = 0
                    If Not Reader("Vl_T03") Is System.DBNull.Value Then .VlT03 = Reader("Vl_T03") Else .VlT03 = 0
                    If Not Reader("Vl_T04") Is System.DBNull.Value Then .VlT04 = Reader("Vl_T04") Else .VlT04 = 0
                    If Not Reader("Vl_T05") Is System.DBNull.Value Then .VlT05 = Reader("Vl_T05") Else .VlT05 = 0
                    If Not Reader("Vl_T06") Is System.DBNull.Value Then .VlT06 = Reader("Vl_T06") Else .VlT06 = 0
                    If Not Reader("Vl_T07") Is System.DBNull.Value Then .VlT07 = Reader("Vl_T07") Else .VlT07 = 0
                    If Not Reader("Vl_T08") Is System.DBNull.Value Then .VlT08 = Reader("Vl_T08") Else .VlT08 = 0
                    If Not Reader("Vl_T09") Is System.DBNull.Value Then .VlT09 = Reader("Vl_T09") Else .VlT09 = 0
                    If Not Reader("Vl_T10") Is System.DBNull.Value Then .VlT10 = Reader("Vl_T10") Else .VlT10 = 0
                    If Not Reader("Vl_T11") Is System.DBNull.Value Then .VlT11 = Reader("Vl_T11") Else .VlT11 = 0
                    If Not Reader("Vl_T12") Is System.DBNull.Value Then .VlT12 = Reader("Vl_T12") Else .VlT12 = 0
                    If Not Reader("Vl_T13") Is System.DBNull.Value Then .VlT13 = Reader("Vl_T13") Else .VlT13 = 0
                    If Not Reader("Vl_T14") Is System.DBNull.Value Then .VlT14 = Reader("Vl_T14") Else .VlT14 = 0
                    If Not Reader("Vl_T15") Is System.DBNull.Value Then .VlT15 = Reader("Vl_T15") Else .VlT15 = 0
                    If Not Reader("Vl_T16") Is System.DBNull.Value Then .VlT16 = Reader("Vl_T16") Else .VlT16 = 0
                    If Not Reader("Vl_T17") Is System.DBNull.Value Then .VlT17 = Reader("Vl_T17") Else .VlT17 = 0
                    If Not Reader("Vl_T18") Is System.DBNull.Value Then .VlT18 = Reader("Vl_T18") Else .VlT18 = 0
                    If Not Reader("Vl_T19") Is System.DBNull.Value Then .VlT19 = Reader("Vl_T19") Else .VlT19 = 0
                    If Not Reader("Vl_T20") Is System.DBNull.Value Then .VlT20 = Reader("Vl_T20") Else .VlT20 = 0
                    If Not Reader("Ds_T01") Is System.DBNull.Value Then .DsT01 = Reader("Ds_T01") Else .DsT01 = String.Empty
                    If Not Reader("Ds_T02") Is System.DBNull.Value Then .DsT02 = Reader("Ds_T02") Else .DsT02 = String.Empty
                    If Not Reader("Ds_T03") Is System.DBNull.Value Then .DsT03 = Reader("Ds_T03") Else .DsT03 = String.Empty
                    If Not Reader("Ds_T04") Is System.DBNull.Value Then .DsT04 = Reader("Ds_T04") Else .DsT04 = String.Empty
                    If Not Reader("Ds_T05") Is System.DBNull.Value Then .DsT05 = Reader("Ds_T05") Else .DsT05 = String.Empty
                    If Not Reader("Ds_T06") Is System.DBNull.Value Then .DsT06 = Reader("Ds_T06") Else .DsT06 = String.Empty
                    If Not Reader("Ds_T07") Is System.DBNull.Value Then .DsT07 = Reader("Ds_T07") Else .DsT07 = String.Empty
                    If Not Reader("Ds_T08") Is System.DBNull.Value Then .DsT08 = Reader("Ds_T08") Else .DsT08 = String.Empty
                    If Not Reader("Ds_T09") Is System.DBNull.Value Then .DsT09 = Reader("Ds_T09") Else .DsT09 = String.Empty
                    If Not Reader("Ds_T10") Is System.DBNull.Value Then .DsT10 = Reader("Ds_T10") Else .DsT10 = String.Empty
                    If Not Reader("Ds_T12") Is System.DBNull.Value Then .DsT12 = Reader("Ds_T12") Else .DsT12 = String.Empty
                    If Not Reader("Ds_T13") Is System.DBNull.Value Then .DsT13 = Reader("Ds_T13") Else .DsT13 = String.Empty
                    If Not Reader("Ds_T15") Is System.DBNull.Value Then .DsT15 = Reader("Ds_T15") Else .DsT15 = String.Empty
                    If Not Reader("Ds_T16") Is System.DBNull.Value Then .DsT16 = Reader("Ds_T16") Else .DsT16 = String.Empty
                    If Not Reader("Ds_T17") Is System.DBNull.Value Then .DsT17 = Reader("Ds_T17") Else .DsT17 = String.Empty
                    If Not Reader("Ds_T18") Is System.DBNull.Value Then .DsT18 = Reader("Ds_T18") Else .DsT18 = String.Empty
                    If Not Reader("Ds_T19") Is System.DBNull.Value Then .DsT19 = Reader("Ds_T19") Else .DsT19 = String.Empty
                    If Not Reader("Ds_T20") Is System.DBNull.Value Then .DsT20 = Reader("Ds_T20") Else .DsT20 = String.Empty

                    If Not Reader("No_CheckSum") Is System.DBNull.Value Then .NoCheckSum = Reader("No_CheckSum") Else .NoCheckSum = 0

                End With
            End If
        Catch ex As System.Exception
            Throw ex
        Finally
            ' Closes the connection whether a row was found, no row was found or an exception
            ' occurred.
            Me.BDados.FecharConexao()
            If Not (Reader Is Nothing) Then Reader.Close()
        End Try
        ' Either the mapped object or Nothing, so callers must test for Nothing before using the
        ' result.
        Return _MapaResumoECF
    End Function

    ''' <summary>
    ''' Same query, filters and mapping as Consultar, but it never opens or closes the BDados
    ''' connection; it only closes its own reader. The caller owns the connection and can run this
    ''' inside work it has already opened on the same BancoDeDados, for example within its own
    ''' transaction.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal DtMovimentoInicial As DateTime = Nothing, Optional ByVal DtMovimentoFinal As DateTime = Nothing, Optional ByVal NoImpressora As Byte = Nothing, Optional ByVal QtContReducoes As Integer = Nothing) As List(Of MapaResumoECFBO)
        Dim MapaResumoECFDAL As IMapaResumoECFDAL = FabricaDeDados.FabricarMapaResumoECFDAL()
        Dim Reader As DbDataReader = Nothing
        Dim ListaMapaResumoECF As New List(Of MapaResumoECFBO)
        Try
            ' The permission check runs with whatever connection state the caller left, because no
            ' AbrirConexao comes before it here.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Reader = MapaResumoECFDAL._consultar(Me.BDados, CdPessoaUsuaria, DtMovimentoInicial, DtMovimentoFinal, NoImpressora, QtContReducoes)
            While Reader.Read
                Dim _MapaResumoECF As New BriviLio.Valor.MapaResumoECFBO(Me.BDados)
                With _MapaResumoECF
                    ' This mapping block repeats the one in Consultar line for line, so both must
                    ' be kept in step.
                    If Not Reader("Al_T01") Is System.DBNull.Value Then .AlT01 = Reader("Al_T01") Else .AlT01 = 0
                    If Not Reader("Al_T02") Is System.DBNull.Value Then .AlT02 = Reader("Al_T02") Else .AlT02 = 0
                    If Not Reader("Al_T03") Is System.DBNull.Value Then .AlT03 = Reader("Al_T03") Else .AlT03 = 0
                    If Not Reader("Al_T04") Is System.DBNull.Value Then .AlT04 = Reader("Al_T04") Else .AlT04 = 0
                    If Not Reader("Al_T05") Is System.DBNull.Value Then .AlT05 = Reader("Al_T05") Else .AlT05 = 0
                    If Not Reader("Al_T06") Is System.DBNull.Value Then .AlT06 = Reader("Al_T06") Else .AlT06 = 0
                    If Not Reader("Al_T07") Is System.DBNull.Value Then .AlT07 = Reader("Al_T07") Else .AlT07 = 0
                    If Not Reader("Al_T08") Is System.DBNull.Value Then .AlT08 = Reader("Al_T08") Else .AlT08 = 0
                    If Not Reader("Al_T09") Is System.DBNull.Value Then .AlT09 = Reader("Al_T09") Else .AlT09 = 0
                    If Not Reader("Al_T10") Is System.DBNull.Value Then .AlT10 = Reader("Al_T10") Else .AlT10 = 0
                    If Not Reader("Al_T11") Is System.DBNull.Value Then .AlT11 = Reader("Al_T11") Else .AlT11 = 0
                    If Not Reader("Al_T12") Is System.DBNull.Value Then .AlT12 = Reader("Al_T12") Else .AlT12 = 0
                    If Not Reader("Al_T13") Is System.DBNull.Value Then .AlT13 = Reader("Al_T13") Else .AlT13 = 0
                    If Not Reader("Al_T14") Is System.DBNull.Value Then .AlT14 = Reader("Al_T14") Else .AlT14 = 0
                    If Not Reader("Al_T15") Is System.DBNull.Value Then .AlT15 = Reader("Al_T15") Else .AlT15 = 0
                    If Not Reader("Al_T16") Is System.DBNull.Value Then .AlT16 = Reader("Al_T16") Else .AlT16 = 0
                    If Not Reader("Al_T17") Is System.DBNull.Value Then .AlT17 = Reader("Al_T17") Else .AlT17 = 0
                    If Not Reader("Al_T18") Is System.DBNull.Value Then .AlT18 = Reader("Al_T18") Else .AlT18 = 0
                    If Not Reader("Al_T19") Is System.DBNull.Value Then .AlT19 = Reader("Al_T19") Else .AlT19 = 0
                    If Not Reader("Al_T20") Is System.DBNull.Value Then .AlT20 = Reader("Al_T20") Else .AlT20 = 0
                    If Not Reader("Cd_PessoaUsuaria") Is System.DBNull.Value Then .CdPessoaUsuaria = Reader("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not Reader("Dt_EmissaoReducaoZ") Is System.DBNull.Value Then .DtEmissaoReducaoZ = Reader("Dt_EmissaoReducaoZ") Else .DtEmissaoReducaoZ = Nothing
                    If Not Reader("Dt_Movimento") Is System.DBNull.Value Then .DtMovimento = Reader("Dt_Movimento") Else .DtMovimento = Nothing
                    If Not Reader("Ic_Sincronizado") Is System.DBNull.Value Then .IcSincronizado = Reader("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not Reader("No_Checksum") Is System.DBNull.Value Then .NoCheckSum = Reader("No_Checksum") Else .NoCheckSum = 0
                    If Not Reader("No_ContadorReinicioDeOperacao") Is System.DBNull.Value Then .NoContadorReinicioDeOperacao = Reader("No_ContadorReinicioDeOperacao") Else .NoContadorReinicioDeOperacao = 0
                    If Not Reader("No_CupomFiscalFinal") Is System.DBNull.Value Then .NoCupomFiscalFinal = Reader("No_CupomFiscalFinal") Else .NoCupomFiscalFinal = 0
                    If Not Reader("No_CupomFiscalInicial") Is System.DBNull.Value Then .NoCupomFiscalInicial = Reader("No_CupomFiscalInicial") Else .NoCupomFiscalInicial = 0
                    If Not Reader("No_Impressora") Is System.DBNull.Value Then .NoImpressora = Reader("No_Impressora") Else .NoImpressora = 0
                    If Not Reader("No_OrdemUsuario") Is System.DBNull.Value Then .NoOrdemUsuario = Reader("No_OrdemUsuario") Else .NoOrdemUsuario = 0
                    If Not Reader("Qt_ContOperacoes") Is System.DBNull.Value Then .QtContOperacoes = Reader("Qt_ContOperacoes") Else .QtContOperacoes = 0
                    If Not Reader("Qt_ContReducoes") Is System.DBNull.Value Then .QtContReducoes = Reader("Qt_ContReducoes") Else .QtContReducoes = 0
                    If Not Reader("Tp_T01") Is System.DBNull.Value Then .TpT01 = Reader("Tp_T01") Else .TpT01 = 0
                    If Not Reader("Tp_T02") Is System.DBNull.Value Then .TpT02 = Reader("Tp_T02") Else .TpT02 = 0
                    If Not Reader("Tp_T03") Is System.DBNull.Value Then .TpT03 = Reader("Tp_T03") Else .TpT03 = 0
                    If Not Reader("Tp_T04") Is System.DBNull.Value Then .TpT04 = Reader("Tp_T04") Else .TpT04 = 0
                    If Not Reader("Tp_T05") Is System.DBNull.Value Then .TpT05 = Reader("Tp_T05") Else .TpT05 = 0
                    If Not Reader("Tp_T06") Is System.DBNull.Value Then .TpT06 = Reader("Tp_T06") Else .TpT06 = 0
                    If Not Reader("Tp_T07") Is System.DBNull.Value Then .TpT07 = Reader("Tp_T07") Else .TpT07 = 0
                    If Not Reader("Tp_T08") Is System.DBNull.Value Then .TpT08 = Reader("Tp_T08") Else .TpT08 = 0
                    If Not Reader("Tp_T09") Is System.DBNull.Value Then .TpT09 = Reader("Tp_T09") Else .TpT09 = 0
                    If Not Reader("Tp_T10") Is System.DBNull.Value Then .TpT10 = Reader("Tp_T10") Else .TpT10 = 0
                    If Not Reader("Tp_T11") Is System.DBNull.Value Then .TpT11 = Reader("Tp_T11") Else .TpT11 = 0
                    If Not Reader("Tp_T12") Is System.DBNull.Value Then .TpT12 = Reader("Tp_T12") Else .TpT12 = 0
                    If Not Reader("Tp_T13") Is System.DBNull.Value Then .TpT13 = Reader("Tp_T13") Else .TpT13 = 0
                    If Not Reader("Tp_T14") Is System.DBNull.Value Then .TpT14 = Reader("Tp_T14") Else .TpT14 = 0
                    If Not Reader("Tp_T15") Is System.DBNull.Value Then .TpT15 = Reader("Tp_T15") Else .TpT15 = 0
                    If Not Reader("Tp_T16") Is System.DBNull.Value Then .TpT16 = Reader("Tp_T16") Else .TpT16 = 0
                    If Not Reader("Tp_T17") Is System.DBNull.Value Then .TpT17 = Reader("Tp_T17") Else .TpT17 = 0
                    If Not Reader("Tp_T18") Is System.DBNull.Value Then .TpT18 = Reader("Tp_T18") Else .TpT18 = 0
                    If Not Reader("Tp_T19") Is System.DBNull.Value Then .TpT19 = Reader("Tp_T19") Else .TpT19 = 0
                    If Not Reader("Tp_T20") Is System.DBNull.Value Then .TpT20 = Reader("Tp_T20") Else .TpT20 = 0
                    If Not Reader("Vl_Acrescimos") Is System.DBNull.Value Then .VlAcrescimos = Reader("Vl_Acrescimos") Else .VlAcrescimos = 0
                    If Not Reader("Vl_Cancelamentos") Is System.DBNull.Value Then .VlCancelamentos = Reader("Vl_Cancelamentos") Else .VlCancelamentos = 0
                    If Not Reader("Vl_Descontos") Is System.DBNull.Value Then .VlDescontos = Reader("Vl_Descontos") Else .VlDescontos = 0
                    If Not Reader("Vl_GTotalFinal") Is System.DBNull.Value Then .VlGTotalFinal = Reader("Vl_GTotalFinal") Else .VlGTotalFinal = 0
                    If Not Reader("Vl_GTotalInicial") Is System.DBNull.Value Then .VlGTotalInicial = Reader("Vl_GTotalInicial") Else .VlGTotalInicial = 0
                    If Not Reader("Vl_Isentas") Is System.DBNull.Value Then .VlIsentas = Reader("Vl_Isentas") Else .VlIsentas = 0
                    If Not Reader("Vl_NaoIncidencia") Is System.DBNull.Value Then .VlNaoIncidencia = Reader("Vl_NaoIncidencia") Else .VlNaoIncidencia = 0
                    If Not Reader("Vl_Servicos") Is System.DBNull.Value Then .VlServicos = Reader("Vl_Servicos") Else .VlServicos = 0
                    If Not Reader("Vl_SubTrib") Is System.DBNull.Value Then .VlSubTrib = Reader("Vl_SubTrib") Else .VlSubTrib = 0
                    If Not Reader("Vl_T01") Is System.DBNull.Value Then .VlT01 = Reader("Vl_T01") Else .VlT01 = 0
                    If Not Reader("Vl_T02") Is System.DBNull.Value Then .VlT02 = Reader("Vl_T02") Else .VlT02 = 0
                    If Not Reader("Vl_T03") Is System.DBNull.Value Then .VlT03 = Reader("Vl_T03") Else .VlT03 = 0
                    If Not Reader("Vl_T04") Is System.DBNull.Value Then .VlT04 = Reader("Vl_T04") Else .VlT04 = 0
                    If Not Reader("Vl_T05") Is System.DBNull.Value Then .VlT05 = Reader("Vl_T05") Else .VlT05 = 0
                    If Not Reader("Vl_T06") Is System.DBNull.Value Then .VlT06 = Reader("Vl_T06") Else .VlT06 = 0
                    If Not Reader("Vl_T07") Is System.DBNull.Value Then .VlT07 = Reader("Vl_T07") Else .VlT07 = 0
                    If Not Reader("Vl_T08") Is System.DBNull.Value Then .VlT08 = Reader("Vl_T08") Else .VlT08 = 0
                    If Not Reader("Vl_T09") Is System.DBNull.Value Then .VlT09 = Reader("Vl_T09") Else .VlT09 = 0
                    If Not Reader("Vl_T10") Is System.DBNull.Value Then .VlT10 = Reader("Vl_T10") Else .VlT10 = 0
                    If Not Reader("Vl_T11") Is System.DBNull.Value Then .VlT11 = Reader("Vl_T11") Else .VlT11 = 0
                    If Not Reader("Vl_T12") Is System.DBNull.Value Then .VlT12 = Reader("Vl_T12") Else .VlT12 = 0
                    If Not Reader("Vl_T13") Is System.DBNull.Value Then .VlT13 = Reader("Vl_T13") Else .VlT13 = 0
                    If Not Reader("Vl_T14") Is System.DBNull.Value Then .VlT14 = Reader("Vl_T14") Else .VlT14 = 0
                    If Not Reader("Vl_T15") Is System.DBNull.Value Then .VlT15 = Reader("Vl_T15") Else .VlT15 = 0
                    If Not Reader("Vl_T16") Is System.DBNull.Value Then .VlT16 = Reader("Vl_T16") Else .VlT16 = 0
                    If Not Reader("Vl_T17") Is System.DBNull.Value Then .VlT17 = Reader("Vl_T17") Else .VlT17 = 0
                    If Not Reader("Vl_T18") Is System.DBNull.Value Then .VlT18 = Reader("Vl_T18") Else .VlT18 = 0
                    If Not Reader("Vl_T19") Is System.DBNull.Value Then .VlT19 = Reader("Vl_T19") Else .VlT19 = 0
                    If Not Reader("Vl_T20") Is System.DBNull.Value Then .VlT20 = Reader("Vl_T20") Else .VlT20 = 0
                    If Not Reader("Ds_T01") Is System.DBNull.Value Then .DsT01 = Reader("Ds_T01") Else .DsT01 = String.Empty
                    If Not Reader("Ds_T02") Is System.DBNull.Value Then .DsT02 = Reader("Ds_T02") Else .DsT02 = String.Empty
                    If Not Reader("Ds_T03") Is System.DBNull.Value Then .DsT03 = Reader("Ds_T03") Else .DsT03 = String.Empty
                    If Not Reader("Ds_T04") Is System.DBNull.Value Then .DsT04 = Reader("Ds_T04") Else .DsT04 = String.Empty
                    If Not Reader("Ds_T05") Is System.DBNull.Value Then .DsT05 = Reader("Ds_T05") Else .DsT05 = String.Empty
                    If Not Reader("Ds_T06") Is System.DBNull.Value Then .DsT06 = Reader("Ds_T06") Else .DsT06 = String.Empty
                    If Not Reader("Ds_T07") Is System.DBNull.Value Then .DsT07 = Reader("Ds_T07") Else .DsT07 = String.Empty
                    If Not Reader("Ds_T08") Is System.DBNull.Value Then .DsT08 = Reader("Ds_T08") Else .DsT08 = String.Empty
                    If Not Reader("Ds_T09") Is System.DBNull.Value Then .DsT09 = Reader("Ds_T09") Else .DsT09 = String.Empty
                    If Not Reader("Ds_T10") Is System.DBNull.Value Then .DsT10 = Reader("Ds_T10") Else .DsT10 = String.Empty
                    If Not Reader("Ds_T12") Is System.DBNull.Value Then .DsT12 = Reader("Ds_T12") Else .DsT12 = String.Empty
                    If Not Reader("Ds_T13") Is System.DBNull.Value Then .DsT13 = Reader("Ds_T13") Else .DsT13 = String.Empty
                    If Not Reader("Ds_T15") Is System.DBNull.Value Then .DsT15 = Reader("Ds_T15") Else .DsT15 = String.Empty
                    If Not Reader("Ds_T16") Is System.DBNull.Value Then .DsT16 = Reader("Ds_T16") Else .DsT16 = String.Empty
                    If Not Reader("Ds_T17") Is System.DBNull.Value Then .DsT17 = Reader("Ds_T17") Else .DsT17 = String.Empty
                    If Not Reader("Ds_T18") Is System.DBNull.Value Then .DsT18 = Reader("Ds_T18") Else .DsT18 = String.Empty
                    If Not Reader("Ds_T19") Is System.DBNull.Value Then .DsT19 = Reader("Ds_T19") Else .DsT19 = String.Empty
                    If Not Reader("Ds_T20") Is System.DBNull.Value Then .DsT20 = Reader("Ds_T20") Else .DsT20 = String.Empty

                    If Not Reader("No_CheckSum") Is System.DBNull.Value Then .NoCheckSum = Reader("No_CheckSum") Else .NoCheckSum = 0

                End With
                ' As in Consultar, an exception on any column discards the whole list and
                ' propagates after the reader is closed.
                ListaMapaResumoECF.Add(_MapaResumoECF)
            End While
        Catch ex As System.Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection is left as the caller had it, which is the
            ' difference from Consultar.
            If Not (Reader Is Nothing) Then Reader.Close()
        End Try
        ' An empty list when no row matched, never Nothing.
        Return ListaMapaResumoECF
    End Function

    ''' <summary>
    ''' Counterpart of Obter with no AbrirConexao or FecharConexao. It has the same all-defaults
    ''' guard, the same single-row read and the same Nothing result when nothing matches, so the
    ''' caller must have the BDados connection in the state the DAL needs.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As DateTime, ByRef NoImpressora As Byte, ByRef QtContReducoes As Integer) As MapaResumoECFBO
        ' Thrown before the Try, so no reader exists yet and the Finally block is not involved.
        If ((CdPessoaUsuaria = Nothing) And (DtMovimento = Nothing) And (NoImpressora = Nothing) And (QtContReducoes = Nothing)) Then Throw New Exception("Erro na consulta da MapaResumoECF, não foi informado o código para pesquisa")
        Dim MapaResumoECFDAL As IMapaResumoECFDAL = FabricaDeDados.FabricarMapaResumoECFDAL()
        Dim Reader As DbDataReader = Nothing
        Dim _MapaResumoECF As MapaResumoECFBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Reader = MapaResumoECFDAL._obter(Me.BDados, CdPessoaUsuaria, DtMovimento, NoImpressora, QtContReducoes)
            ' Only the first row is mapped, as in Obter.
            If Reader.Read Then
                _MapaResumoECF = New BriviLio.Valor.MapaResumoECFBO(Me.BDados)
                With _MapaResumoECF
                    If Not Reader("Al_T01") Is System.DBNull.Value Then .AlT01 = Reader("Al_T01") Else .AlT01 = 0
                    If Not Reader("Al_T02") Is System.DBNull.Value Then .AlT02 = Reader("Al_T02") Else .AlT02 = 0
                    If Not Reader("Al_T03") Is System.DBNull.Value Then .AlT03 = Reader("Al_T03") Else .AlT03 = 0
                    If Not Reader("Al_T04") Is System.DBNull.Value Then .AlT04 = Reader("Al_T04") Else .AlT04 = 0
                    If Not Reader("Al_T05") Is System.DBNull.Value Then .AlT05 = Reader("Al_T05") Else .AlT05 = 0
                    If Not Reader("Al_T06") Is System.DBNull.Value Then .AlT06 = Reader("Al_T06") Else .AlT06 = 0
                    If Not Reader("Al_T07") Is System.DBNull.Value Then .AlT07 = Reader("Al_T07") Else .AlT07 = 0
                    If Not Reader("Al_T08") Is System.DBNull.Value Then .AlT08 = Reader("Al_T08") Else .AlT08 = 0
                    If Not Reader("Al_T09") Is System.DBNull.Value Then .AlT09 = Reader("Al_T09") Else .AlT09 = 0
                    If Not Reader("Al_T10") Is System.DBNull.Value Then .AlT10 = Reader("Al_T10") Else .AlT10 = 0
                    If Not Reader("Al_T11") Is System.DBNull.Value Then .AlT11 = Reader("Al_T11") Else .AlT11 = 0
                    If Not Reader("Al_T12") Is System.DBNull.Value Then .AlT12 = Reader("Al_T12") Else .AlT12 = 0
                    If Not Reader("Al_T13") Is System.DBNull.Value Then .AlT13 = Reader("Al_T13") Else .AlT13 = 0
                    If Not Reader("Al_T14") Is System.DBNull.Value Then .AlT14 = Reader("Al_T14") Else .AlT14 = 0
                    If Not Reader("Al_T15") Is System.DBNull.Value Then .AlT15 = Reader("Al_T15") Else .AlT15 = 0
                    If Not Reader("Al_T16") Is System.DBNull.Value Then .AlT16 = Reader("Al_T16") Else .AlT16 = 0
                    If Not Reader("Al_T17") Is System.DBNull.Value Then .AlT17 = Reader("Al_T17") Else .AlT17 = 0
                    If Not Reader("Al_T18") Is System.DBNull.Value Then .AlT18 = Reader("Al_T18") Else .AlT18 = 0
                    If Not Reader("Al_T19") Is System.DBNull.Value Then .AlT19 = Reader("Al_T19") Else .AlT19 = 0
                    If Not Reader("Al_T20") Is System.DBNull.Value Then .AlT20 = Reader("Al_T20") Else .AlT20 = 0
                    If Not Reader("Cd_PessoaUsuaria") Is System.DBNull.Value Then .CdPessoaUsuaria = Reader("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not Reader("Dt_EmissaoReducaoZ") Is System.DBNull.Value Then .DtEmissaoReducaoZ = Reader("Dt_EmissaoReducaoZ") Else .DtEmissaoReducaoZ = Nothing
                    If Not Reader("Dt_Movimento") Is System.DBNull.Value Then .DtMovimento = Reader("Dt_Movimento") Else .DtMovimento = Nothing
                    If Not Reader("Ic_Sincronizado") Is System.DBNull.Value Then .IcSincronizado = Reader("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not Reader("No_Checksum") Is System.DBNull.Value Then .NoCheckSum = Reader("No_Checksum") Else .NoCheckSum = 0
                    If Not Reader("No_ContadorReinicioDeOperacao") Is System.DBNull.Value Then .NoContadorReinicioDeOperacao = Reader("No_ContadorReinicioDeOperacao") Else .NoContadorReinicioDeOperacao = 0
                    If Not Reader("No_CupomFiscalFinal") Is System.DBNull.Value Then .NoCupomFiscalFinal = Reader("No_CupomFiscalFinal") Else .NoCupomFiscalFinal = 0
                    If Not Reader("No_CupomFiscalInicial") Is System.DBNull.Value Then .NoCupomFiscalInicial = Reader("No_CupomFiscalInicial") Else .NoCupomFiscalInicial = 0
                    If Not Reader("No_Impressora") Is System.DBNull.Value Then .NoImpressora = Reader("No_Impressora") Else .NoImpressora = 0
                    If Not Reader("No_OrdemUsuario") Is System.DBNull.Value Then .NoOrdemUsuario = Reader("No_OrdemUsuario") Else .NoOrdemUsuario = 0
                    If Not Reader("Qt_ContOperacoes") Is System.DBNull.Value Then .QtContOperacoes = Reader("Qt_ContOperacoes") Else .QtContOperacoes = 0
                    If Not Reader("Qt_ContReducoes") Is System.DBNull.Value Then .QtContReducoes = Reader("Qt_ContReducoes") Else .QtContReducoes = 0
                    If Not Reader("Tp_T01") Is System.DBNull.Value Then .TpT01 = Reader("Tp_T01") Else .TpT01 = 0
                    If Not Reader("Tp_T02") Is System.DBNull.Value Then .TpT02 = Reader("Tp_T02") Else .TpT02 = 0
                    If Not Reader("Tp_T03") Is System.DBNull.Value Then .TpT03 = Reader("Tp_T03") Else .TpT03 = 0
                    If Not Reader("Tp_T04") Is System.DBNull.Value Then .TpT04 = Reader("Tp_T04") Else .TpT04 = 0
                    If Not Reader("Tp_T05") Is System.DBNull.Value Then .TpT05 = Reader("Tp_T05") Else .TpT05 = 0
                    If Not Reader("Tp_T06") Is System.DBNull.Value Then .TpT06 = Reader("Tp_T06") Else .TpT06 = 0
                    If Not Reader("Tp_T07") Is System.DBNull.Value Then .TpT07 = Reader("Tp_T07") Else .TpT07 = 0
                    If Not Reader("Tp_T08") Is System.DBNull.Value Then .TpT08 = Reader("Tp_T08") Else .TpT08 = 0
                    If Not Reader("Tp_T09") Is System.DBNull.Value Then .TpT09 = Reader("Tp_T09") Else .TpT09 = 0
                    If Not Reader("Tp_T10") Is System.DBNull.Value Then .TpT10 = Reader("Tp_T10") Else .TpT10 = 0
                    If Not Reader("Tp_T11") Is System.DBNull.Value Then .TpT11 = Reader("Tp_T11") Else .TpT11 = 0
                    If Not Reader("Tp_T12") Is System.DBNull.Value Then .TpT12 = Reader("Tp_T12") Else .TpT12 = 0
                    If Not Reader("Tp_T13") Is System.DBNull.Value Then .TpT13 = Reader("Tp_T13") Else .TpT13 = 0
                    If Not Reader("Tp_T14") Is System.DBNull.Value Then .TpT14 = Reader("Tp_T14") Else .TpT14 = 0
                    If Not Reader("Tp_T15") Is System.DBNull.Value Then .TpT15 = Reader("Tp_T15") Else .TpT15 = 0
                    If Not Reader("Tp_T16") Is System.DBNull.Value Then .TpT16 = Reader("Tp_T16") Else .TpT16 = 0
                    If Not Reader("Tp_T17") Is System.DBNull.Value Then .TpT17 = Reader("Tp_T17") Else .TpT17 = 0
                    If Not Reader("Tp_T18") Is System.DBNull.Value Then .TpT18 = Reader("Tp_T18") Else .TpT18 = 0
                    If Not Reader("Tp_T19") Is System.DBNull.Value Then .TpT19 = Reader("Tp_T19") Else .TpT19 = 0
                    If Not Reader("Tp_T20") Is System.DBNull.Value Then .TpT20 = Reader("Tp_T20") Else .TpT20 = 0
                    If Not Reader("Vl_Acrescimos") Is System.DBNull.Value Then .VlAcrescimos = Reader("Vl_Acrescimos") Else .VlAcrescimos = 0
                    If Not Reader("Vl_Cancelamentos") Is System.DBNull.Value Then .VlCancelamentos = Reader("Vl_Cancelamentos") Else .VlCancelamentos = 0
                    If Not Reader("Vl_Descontos") Is System.DBNull.Value Then .VlDescontos = Reader("Vl_Descontos") Else .VlDescontos = 0
                    If Not Reader("Vl_GTotalFinal") Is System.DBNull.Value Then .VlGTotalFinal = Reader("Vl_GTotalFinal") Else .VlGTotalFinal = 0
                    If Not Reader("Vl_GTotalInicial") Is System.DBNull.Value Then .VlGTotalInicial = Reader("Vl_GTotalInicial") Else .VlGTotalInicial = 0
                    If Not Reader("Vl_Isentas") Is System.DBNull.Value Then .VlIsentas = Reader("Vl_Isentas") Else .VlIsentas = 0
                    If Not Reader("Vl_NaoIncidencia") Is System.DBNull.Value Then .VlNaoIncidencia = Reader("Vl_NaoIncidencia") Else .VlNaoIncidencia = 0
                    If Not Reader("Vl_Servicos") Is System.DBNull.Value Then .VlServicos = Reader("Vl_Servicos") Else .VlServicos = 0
                    If Not Reader("Vl_SubTrib") Is System.DBNull.Value Then .VlSubTrib = Reader("Vl_SubTrib") Else .VlSubTrib = 0
                    If Not Reader("Vl_T01") Is System.DBNull.Value Then .VlT01 = Reader("Vl_T01") Else .VlT01 = 0
                    If Not Reader("Vl_T02") Is System.DBNull.Value Then .VlT02 = Reader("Vl_T02") Else .VlT02 = 0
                    If Not Reader("Vl_T03") Is System.DBNull.Value Then .VlT03 = Reader("Vl_T03") Else .VlT03 = 0
                    If Not Reader("Vl_T04") Is System.DBNull.Value Then .VlT04 = Reader("Vl_T04") Else .VlT04 = 0
                    If Not Reader("Vl_T05") Is System.DBNull.Value Then .VlT05 = Reader("Vl_T05") Else .VlT05 = 0
                    If Not Reader("Vl_T06") Is System.DBNull.Value Then .VlT06 = Reader("Vl_T06") Else .VlT06 = 0
                    If Not Reader("Vl_T07") Is System.DBNull.Value Then .VlT07 = Reader("Vl_T07") Else .VlT07 = 0
                    If Not Reader("Vl_T08") Is System.DBNull.Value Then .VlT08 = Reader("Vl_T08") Else .VlT08 = 0
                    If Not Reader("Vl_T09") Is System.DBNull.Value Then .VlT09 = Reader("Vl_T09") Else .VlT09 = 0
                    If Not Reader("Vl_T10") Is System.DBNull.Value Then .VlT10 = Reader("Vl_T10") Else .VlT10 = 0
                    If Not Reader("Vl_T11") Is System.DBNull.Value Then .VlT11 = Reader("Vl_T11") Else .VlT11 = 0
                    If Not Reader("Vl_T12") Is System.DBNull.Value Then .VlT12 = Reader("Vl_T12") Else .VlT12 = 0
                    If Not Reader("Vl_T13") Is System.DBNull.Value Then .VlT13 = Reader("Vl_T13") Else .VlT13 = 0
                    If Not Reader("Vl_T14") Is System.DBNull.Value Then .VlT14 = Reader("Vl_T14") Else .VlT14 = 0
                    If Not Reader("Vl_T15") Is System.DBNull.Value Then .VlT15 = Reader("Vl_T15") Else .VlT15 = 0
                    If Not Reader("Vl_T16") Is System.DBNull.Value Then .VlT16 = Reader("Vl_T16") Else .VlT16 = 0
                    If Not Reader("Vl_T17") Is System.DBNull.Value Then .VlT17 = Reader("Vl_T17") Else .VlT17 = 0
                    If Not Reader("Vl_T18") Is System.DBNull.Value Then .VlT18 = Reader("Vl_T18") Else .VlT18 = 0
                    If Not Reader("Vl_T19") Is System.DBNull.Value Then .VlT19 = Reader("Vl_T19") Else .VlT19 = 0
                    If Not Reader("Vl_T20") Is System.DBNull.Value Then .VlT20 = Reader("Vl_T20") Else .VlT20 = 0
                    If Not Reader("Ds_T01") Is System.DBNull.Value Then .DsT01 = Reader("Ds_T01") Else .DsT01 = String.Empty
                    If Not Reader("Ds_T02") Is System.DBNull.Value Then .DsT02 = Reader("Ds_T02") Else .DsT02 = String.Empty
                    If Not Reader("Ds_T03") Is System.DBNull.Value Then .DsT03 = Reader("Ds_T03") Else .DsT03 = String.Empty
                    If Not Reader("Ds_T04") Is System.DBNull.Value Then .DsT04 = Reader("Ds_T04") Else .DsT04 = String.Empty
                    If Not Reader("Ds_T05") Is System.DBNull.Value Then .DsT05 = Reader("Ds_T05") Else .DsT05 = String.Empty
                    If Not Reader("Ds_T06") Is System.DBNull.Value Then .DsT06 = Reader("Ds_T06") Else .DsT06 = String.Empty
                    If Not Reader("Ds_T07") Is System.DBNull.Value Then .DsT07 = Reader("Ds_T07") Else .DsT07 = String.Empty
                    If Not Reader("Ds_T08") Is System.DBNull.Value Then .DsT08 = Reader("Ds_T08") Else .DsT08 = String.Empty
                    If Not Reader("Ds_T09") Is System.DBNull.Value Then .DsT09 = Reader("Ds_T09") Else .DsT09 = String.Empty
                    If Not Reader("Ds_T10") Is System.DBNull.Value Then .DsT10 = Reader("Ds_T10") Else .DsT10 = String.Empty
                    If Not Reader("Ds_T12") Is System.DBNull.Value Then .DsT12 = Reader("Ds_T12") Else .DsT12 = String.Empty
                    If Not Reader("Ds_T13") Is System.DBNull.Value Then .DsT13 = Reader("Ds_T13") Else .DsT13 = String.Empty
                    If Not Reader("Ds_T15") Is System.DBNull.Value Then .DsT15 = Reader("Ds_T15") Else .DsT15 = String.Empty
                    If Not Reader("Ds_T16") Is System.DBNull.Value Then .DsT16 = Reader("Ds_T16") Else .DsT16 = String.Empty
                    If Not Reader("Ds_T17") Is System.DBNull.Value Then .DsT17 = Reader("Ds_T17") Else .DsT17 = String.Empty
                    If Not Reader("Ds_T18") Is System.DBNull.Value Then .DsT18 = Reader("Ds_T18") Else .DsT18 = String.Empty
                    If Not Reader("Ds_T19") Is System.DBNull.Value Then .DsT19 = Reader("Ds_T19") Else .DsT19 = String.Empty
                    If Not Reader("Ds_T20") Is System.DBNull.Value Then .DsT20 = Reader("Ds_T20") Else .DsT20 = String.Empty

                    If Not Reader("No_CheckSum") Is System.DBNull.Value Then .NoCheckSum = Reader("No_CheckSum") Else .NoCheckSum = 0

                End With
            End If
        Catch ex As System.Exception
            Throw ex
        Finally
            ' Closes only the reader. The connection stays open or closed as the caller left it,
            ' including after an exception.
            If Not (Reader Is Nothing) Then Reader.Close()
        End Try
        Return _MapaResumoECF
    End Function

    ''' <summary>
    ''' Saves, inside one new transaction, every object in the list whose FoiAtualizado is True; the
    ''' others are skipped without touching the database. For example, a list of three where only
    ''' the second is flagged makes exactly one _salvar call. An empty list, or one with no flagged
    ''' item, still opens and completes an empty scope.
    ''' </summary>
    Public Sub Salvar(ByRef MapaResumoECFBO As List(Of MapaResumoECFBO))
        Try
            ' This first connection serves only the permission check.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            Else
                ' The connection is closed before the TransactionScope is created and reopened
                ' inside it. A connection opened inside the scope is enlisted in the scope's
                ' ambient transaction when it opens, while one that was already open before the
                ' scope existed would not be.
                Me.BDados.FecharConexao()
                ' RequiresNew starts an independent transaction even when the caller already has
                ' an ambient one. These saves therefore commit or roll back on their own, whatever
                ' happens to the caller's transaction.
                Using trs As New TransactionScope(TransactionScopeOption.RequiresNew)
                    Me.BDados.AbrirConexao()
                    ' Items are saved in list order, all on the same connection and within the
                    ' same transaction.
                    For Each _MapaResumoECF As MapaResumoECFBO In MapaResumoECFBO
                        If _MapaResumoECF.FoiAtualizado Then
                            ' Each object is rebound to this instance's BDados before saving, so
                            ' an object that was created or loaded with another BancoDeDados is
                            ' written through the connection opened inside this scope.
                            _MapaResumoECF.DefinirBDados(Me.BDados)
                            _MapaResumoECF._salvar()
                        End If
                    Next
                    ' Reached only if every _salvar returned normally. If any call throws, End
                    ' Using disposes the scope without Complete, and the whole batch, including
                    ' items already saved, is rolled back.
                    trs.Complete()
                End Using
            End If
        Catch ex As System.Exception
            Throw ex
        Finally
            ' By the time this runs, the Using block has already disposed the scope, committing or
            ' rolling back; only the connection is closed here, or the permission-check connection
            ' if the check failed.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Saves one object in its own new transaction. Unlike the list overload, it does not look at
    ''' FoiAtualizado, so _salvar is called even for an unchanged object.
    ''' </summary>
    Public Sub Salvar(ByRef MapaResumoECFBO As MapaResumoECFBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            Else
                ' Same close, new scope, reopen order as the list overload, so _salvar runs on a
                ' connection opened inside the transaction.
                Me.BDados.FecharConexao()
                Using trs As New TransactionScope(TransactionScopeOption.RequiresNew)
                    Me.BDados.AbrirConexao()
                    ' Rebinding before _salvar makes the object use the connection just opened
                    ' inside the scope.
                    MapaResumoECFBO.DefinirBDados(Me.BDados)
                    MapaResumoECFBO._salvar()
                    ' The transaction covers only what this one _salvar call does; if it throws,
                    ' its partial work is rolled back when the scope is disposed.
                    trs.Complete()
                End Using
            End If
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns a new MapaResumoECFBO built with BDados and writes nothing to the database. It is
    ''' checked against the "Alterar" permission name, not "Incluir".
    ''' </summary>
    Public Function Novo() As MapaResumoECFBO
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Else
                ' The Finally block still runs after this Return expression is evaluated, so the
                ' object reaches the caller with the BDados connection already closed; the write
                ' methods of this class reopen it themselves.
                Return New MapaResumoECFBO(Me.BDados)
            End If
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one object and returns the Integer produced by its _incluir. No TransactionScope is
    ''' created here, so the insert runs on the connection opened for the permission check, under
    ''' whatever transaction the caller may already have.
    ''' </summary>
    Public Function Incluir(ByRef MapaResumoECF As MapaResumoECFBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            Else
                ' Rebinding makes the insert go through this instance's connection, which is open
                ' at this point.
                MapaResumoECF.DefinirBDados(Me.BDados)
                ' The value is returned from inside the Try, so FecharConexao in Finally runs
                ' after _incluir has finished and before the caller receives the result.
                Return MapaResumoECF._incluir()
            End If
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one object through its _alterar, on the same connection used for the permission
    ''' check and without a TransactionScope of its own. Like the single-item Salvar, it makes no
    ''' FoiAtualizado test.
    ''' </summary>
    Public Sub Alterar(ByRef MapaResumoECF As MapaResumoECFBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Else
                ' Rebinding ensures _alterar uses the connection opened just above rather than any
                ' BancoDeDados the object held before.
                MapaResumoECF.DefinirBDados(Me.BDados)
                MapaResumoECF._alterar()
            End If
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every object in the list inside one new transaction. There is no FoiAtualizado
    ''' filter as in the list overload of Salvar, so _excluir is called for each item. If the third
    ''' of five deletions throws, the first two are rolled back together with the rest.
    ''' </summary>
    Public Sub Excluir(ByRef MapaResumoECFBO As List(Of MapaResumoECFBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            Else
                Me.BDados.FecharConexao()
                ' Same close, new scope, reopen sequence as Salvar, so the deletions run on a
                ' connection opened inside the RequiresNew transaction.
                Using trs As New TransactionScope(TransactionScopeOption.RequiresNew)
                    Me.BDados.AbrirConexao()
                    ' Deletions run in list order; an empty list opens and completes an empty
                    ' transaction.
                    For Each _MapaResumoECF As MapaResumoECFBO In MapaResumoECFBO
                        _MapaResumoECF.DefinirBDados(Me.BDados)
                        _MapaResumoECF._excluir()
                    Next
                    ' Reached only after every _excluir returned normally; otherwise disposing the
                    ' scope rolls back all deletions of this call.
                    trs.Complete()
                End Using
            End If
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a single object in its own RequiresNew transaction, first rebinding it to this
    ''' instance's BDados so the deletion uses the connection opened inside the scope.
    ''' </summary>
    Public Sub Excluir(ByRef MapaResumoECFBO As MapaResumoECFBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            Else
                Me.BDados.FecharConexao()
                Using trs As New TransactionScope(TransactionScopeOption.RequiresNew)
                    Me.BDados.AbrirConexao()
                    MapaResumoECFBO.DefinirBDados(Me.BDados)
                    ' If _excluir throws, Complete is skipped and the deletion is rolled back when
                    ' the scope is disposed, before Finally closes the connection.
                    MapaResumoECFBO._excluir()
                    trs.Complete()
                End Using
            End If
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Decides whether an operation name is allowed. It first resolves the user through
    ''' Contexto._obterUsuario with usuarioVO and BDados, so it runs under the connection state its
    ''' callers set up. After that, the five names Consultar, Incluir, Alterar, Excluir and Impremir
    ''' yield True, and any other name throws ErroGenericoException instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        ' Never returned as False: each matching case sets True and every other name throws.
        Dim Retorno As Boolean = False
        ' Runs before the name is examined, so an unknown name still causes a user lookup, and any
        ' exception from that lookup reaches the caller before the name check.
        Dim _UsuarioBO As BriviLio.Valor.UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        ' Names are matched as whole strings; every caller in this class passes one of the first
        ' four.
        Select Case dsMetodo
            Case "Consultar"
                Retorno = True
            Case "Incluir"
                Retorno = True
            Case "Alterar"
                Retorno = True
            Case "Excluir"
                Retorno = True
            ' Matches only the spelling written here; no method in this class passes this name.
            Case "Impremir"
                Retorno = True
            Case Else
                ' For example, dsMetodo "Salvar" ends up here and gives the message "O usuário não
                ' tem permissão para modulo  : Salvar procure o suporte técnico", because the name
                ' and the suffix are joined with + before String.Format inserts them.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select
        ' Reached only through one of the five matching cases, so the value is always True here.
        Return Retorno
    End Function

End Class
