' Reads incoming-note records for one system module and returns them as a list of NotaEntradaBO
' objects. A constructor binds the instance to a BancoDeDados, either one built for the chosen
' module or one passed in from the same assembly, and stores the calling user's UsuarioVO.
' Consultar then runs in a fixed order: it opens the connection, checks permission, gets a reader
' from the DAL, and copies each row into a new NotaEntradaBO. Database nulls become type defaults.
' The connection is closed in Finally whether the query succeeds or fails.
Imports System.Transactions
Imports System.Data.Common
Imports BriviLio.Valor.Comum

Partial Public Class NotaEntradaBP
    ''' <summary>
    ''' Database object shared by every query on this instance and handed to each NotaEntradaBO
    ''' built by Consultar, so loaded objects reuse this same connection holder.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User whose rights are checked before a query runs; stored as given and never replaced after
    ''' construction.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

#Region "Construtores"
    ''' <summary>
    ''' Calling without arguments always throws, so every usable instance has a module and a
    ''' database object.
    ''' </summary>
    Public Sub New()
        ' The message is shown to whoever catches the exception, so keep it meaningful if you
        ' change it.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe NotaEntradaBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' ByRef is not used to write back: neither argument is reassigned here, so the caller's
    ''' variables stay unchanged.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        ' Each listed module gets a BancoDeDados built for that module with an empty second
        ' argument. A module value not listed here leaves _BDados as Nothing, and Consultar would
        ' then fail with a NullReferenceException at AbrirConexao.
        Select Case NoModuloSistema
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.FiscalizaMais
                ' All branches follow the same pattern, so adding a module means adding one more
                ' Case that passes its enum value through unchanged.
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.FiscalizaMais, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Ecommerce
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Ecommerce, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Coringa
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Coringa, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CoringaSAT
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.CoringaSAT, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.GestaoComercial
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.GestaoComercial, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.GestaoCTe
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.GestaoCTe, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.GestaoFinanceira
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.GestaoFinanceira, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.GestaoMercantil
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.GestaoMercantil, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.LoteServiceHB160
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.LoteServiceHB160, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.LoteServiceHB20
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.LoteServiceHB20, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.RedeLegal
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.RedeLegal, "")
        End Select
        ' Assigned after the Select so the user is stored even when no module branch matched.
        Me._usuarioVO = UsuarioVO
    End Sub


    ''' <summary>
    ''' Lets another class in the assembly hand over a BancoDeDados it already holds, so both
    ''' objects work through the same instance instead of building a second one.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "Propriedades"
    ''' <summary>
    ''' Consultar reads the database through this property rather than the field, so both always
    ''' refer to the object set by the constructor.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property
    ''' <summary>
    ''' Exposes the stored user unchanged; the reference is returned, so callers can change the
    ''' object's members.
    ''' </summary>
    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property
#End Region

#Region "Eventos"
    ''' <summary>
    ''' Progress notification for subscribers declared WithEvents; its argument list is set by
    ''' AndamentoNotaEntradaEventHandler.
    ''' </summary>
    Public Event AndamentoNotaEntrada As AndamentoNotaEntradaEventHandler
#End Region

#Region "Métodos Públicos"
    ''' <summary>
    ''' Every filter is optional. Defaults are 0 for numbers, an empty string for text, and
    ''' Date.MinValue for dates, since Nothing as a Date is that value. All values reach the DAL
    ''' unchanged and in the same order, so a call with no arguments sends every default. The DAL
    ''' decides how each value narrows the result.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdFornecedor As Integer = 0,
                          Optional ByVal CdPessoaUsuaria As Integer = 0,
                          Optional ByVal CdTipoNF As Integer = 0,
                          Optional ByVal DsChaveNfe As String = "",
                          Optional ByVal DtEmissaoInicial As Date = Nothing,
                          Optional ByVal DtEmissaoFinal As Date = Nothing,
                          Optional ByVal DtEntregaInicial As Date = Nothing,
                          Optional ByVal DtEntregaFinal As Date = Nothing,
                          Optional ByVal DtSaidaInicial As Date = Nothing,
                          Optional ByVal DtSaidaFinal As Date = Nothing,
                           Optional ByVal NoDespesa As Integer = 0,
                           Optional ByVal NoEntrada As Integer = 0, Optional ByVal NoNota As Integer = 0,
                           Optional ByVal NoTipoEntrada As Integer = 0, Optional ByVal NmFornecedor As String = "",
                           Optional ByVal CdTransportador As Integer = 0, Optional ByVal CdCgcCpf As String = "") As System.Collections.Generic.List(Of NotaEntradaBO)
        ' The factory supplies the INotaEntradaDAL implementation, so this method works only
        ' through the interface and a new DAL object is obtained on each call.
        Dim NotaEntradaDAL As INotaEntradaDAL = FabricaDeDados.FabricarNotaEntradaDAL()
        ' Starts as Nothing so Finally can tell whether the DAL ever returned a reader before
        ' trying to close it.
        Dim daDReader As Common.DbDataReader = Nothing
        ' Created before the Try, so a query with no matching rows returns an empty list rather
        ' than Nothing.
        Dim NotaEntradaBOList As New System.Collections.Generic.List(Of NotaEntradaBO)
        Try
            ' The connection is opened before the permission check, so a refused user still goes
            ' through Finally, which closes it again.
            BDados.AbrirConexao()

            ' Denial is reported as an exception rather than an empty list, so callers can tell
            ' "not allowed" apart from "nothing found".
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar nota de entrada")

            ' The argument order must match the DAL signature exactly. Several parameters share
            ' types (Integer, Date, String), so swapping two of them would still compile but
            ' filter on the wrong field.
            daDReader = NotaEntradaDAL._consultar(BDados, CdFornecedor, CdPessoaUsuaria, CdTipoNF, DsChaveNfe, DtEmissaoInicial, DtEmissaoFinal, DtEntregaInicial, DtEntregaFinal, DtSaidaInicial, DtSaidaFinal, NoDespesa, NoEntrada, NoNota, NoTipoEntrada, NmFornecedor, CdTransportador, CdCgcCpf)
            ' Forward-only read: each row is visited once and turned into its own object, so
            ' memory grows with the number of rows returned.
            While daDReader.Read
                ' Each object receives this instance's BDados, tying it to the same database
                ' object used for the query.
                Dim NotaEntradaBO As New NotaEntradaBO(Me.BDados)
                With NotaEntradaBO
                    ' Every column below follows the same rule: a DBNull becomes a type default
                    ' (String.Empty, 0, 0D, False or Nothing), and any other value is assigned
                    ' as-is with VB's implicit conversion. Each column name must exist in the
                    ' DAL's result set, or the lookup throws and the whole query fails.
                    If daDReader.Item("Cd_Cfop") IsNot DBNull.Value Then
                        .CdCfop = daDReader.Item("Cd_Cfop")
                    Else
                        .CdCfop = String.Empty
                    End If
                    If daDReader.Item("Cd_ForFrete") IsNot DBNull.Value Then
                        .CdForFrete = daDReader.Item("Cd_ForFrete")
                    Else
                        .CdForFrete = 0
                    End If
                    If daDReader.Item("Cd_Fornecedor") IsNot DBNull.Value Then
                        .CdFornecedor = daDReader.Item("Cd_Fornecedor")
                    Else
                        .CdFornecedor = 0
                    End If
                    If daDReader.Item("Cd_Operacao") IsNot DBNull.Value Then
                        .CdOperacao = daDReader.Item("Cd_Operacao")
                    Else
                        .CdOperacao = 0
                    End If
                    If daDReader.Item("Ds_Operacao") IsNot DBNull.Value Then
                        .DsOperacao = daDReader.Item("Ds_Operacao")
                    Else
                        .DsOperacao = String.Empty
                    End If
                    If daDReader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = daDReader.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If daDReader.Item("Cd_TipoNF") IsNot DBNull.Value Then
                        .CdTipoNF = daDReader.Item("Cd_TipoNF")
                    Else
                        .CdTipoNF = 0
                    End If
                    If daDReader.Item("Cd_Veiculo1") IsNot DBNull.Value Then
                        .CdVeiculo1 = daDReader.Item("Cd_Veiculo1")
                    Else
                        .CdVeiculo1 = String.Empty
                    End If
                    If daDReader.Item("Cd_Veiculo2") IsNot DBNull.Value Then
                        .CdVeiculo2 = daDReader.Item("Cd_Veiculo2")
                    Else
                        .CdVeiculo2 = String.Empty
                    End If
                    If daDReader.Item("Ds_ChaveNfe") IsNot DBNull.Value Then
                        .DsChaveNfe = daDReader.Item("Ds_ChaveNfe")
                    Else
                        .DsChaveNfe = String.Empty
                    End If
                    If daDReader.Item("Ds_Serie") IsNot DBNull.Value Then
                        .DsSerie = daDReader.Item("Ds_Serie")
                    Else
                        .DsSerie = String.Empty
                    End If
                    ' A null emission date becomes Nothing, which is Date.MinValue for a Date
                    ' property. Callers testing for "no date" must compare against that value.
                    If daDReader.Item("Dt_Emissao") IsNot DBNull.Value Then
                        .DtEmissao = daDReader.Item("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If
                    If daDReader.Item("Dt_Entrega") IsNot DBNull.Value Then
                        .DtEntrega = daDReader.Item("Dt_Entrega")
                    Else
                        .DtEntrega = Nothing
                    End If
                    If daDReader.Item("Dt_Saida") IsNot DBNull.Value Then
                        .DtSaida = daDReader.Item("Dt_Saida")
                    Else
                        .DtSaida = Nothing
                    End If
                    ' Flag columns default to False on null, so a note with an unset completion
                    ' flag loads as not concluded.
                    If daDReader.Item("Ic_Concluido") IsNot DBNull.Value Then
                        .IcConcluido = daDReader.Item("Ic_Concluido")
                    Else
                        .IcConcluido = False
                    End If
                    If daDReader.Item("Ic_NotaAvulsa") IsNot DBNull.Value Then
                        .IcNotaAvulsa = daDReader.Item("Ic_NotaAvulsa")
                    Else
                        .IcNotaAvulsa = False
                    End If
                    If daDReader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = daDReader.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If daDReader.Item("No_ConhFrete") IsNot DBNull.Value Then
                        .NoConhFrete = daDReader.Item("No_ConhFrete")
                    Else
                        .NoConhFrete = String.Empty
                    End If
                    If daDReader.Item("No_Despesa") IsNot DBNull.Value Then
                        .NoDespesa = daDReader.Item("No_Despesa")
                    Else
                        .NoDespesa = 0
                    End If
                    If daDReader.Item("No_Entrada") IsNot DBNull.Value Then
                        .NoEntrada = daDReader.Item("No_Entrada")
                    Else
                        .NoEntrada = 0
                    End If
                    If daDReader.Item("No_Nota") IsNot DBNull.Value Then
                        .NoNota = daDReader.Item("No_Nota")
                    Else
                        .NoNota = 0
                    End If
                    If daDReader.Item("No_TipoEntrada") IsNot DBNull.Value Then
                        .NoTipoEntrada = daDReader.Item("No_TipoEntrada")
                    Else
                        .NoTipoEntrada = 0
                    End If
                    If daDReader.Item("No_TipoFrete") IsNot DBNull.Value Then
                        .NoTipoFrete = daDReader.Item("No_TipoFrete")
                    Else
                        .NoTipoFrete = 0
                    End If
                    ' Money columns default to 0D. For example, a row with Vl_Frete null and
                    ' Vl_Total 150 loads with VlFrete = 0 and VlTotal = 150, and a null value
                    ' cannot be told apart from a stored zero after loading.
                    If daDReader.Item("Vl_AcrescimoGeral") IsNot DBNull.Value Then
                        .VlAcrescimoGeral = daDReader.Item("Vl_AcrescimoGeral")
                    Else
                        .VlAcrescimoGeral = 0D
                    End If
                    If daDReader.Item("Vl_BasCalIcms") IsNot DBNull.Value Then
                        .VlBasCalIcms = daDReader.Item("Vl_BasCalIcms")
                    Else
                        .VlBasCalIcms = 0D
                    End If
                    If daDReader.Item("Vl_BasCalIcmsST") IsNot DBNull.Value Then
                        .VlBasCalIcmsST = daDReader.Item("Vl_BasCalIcmsST")
                    Else
                        .VlBasCalIcmsST = 0D
                    End If
                    If daDReader.Item("Vl_BCCofins") IsNot DBNull.Value Then
                        .VlBCCofins = daDReader.Item("Vl_BCCofins")
                    Else
                        .VlBCCofins = 0D
                    End If
                    If daDReader.Item("Vl_BCPis") IsNot DBNull.Value Then
                        .VlBCPis = daDReader.Item("Vl_BCPis")
                    Else
                        .VlBCPis = 0D
                    End If
                    If daDReader.Item("Vl_DescontoGeral") IsNot DBNull.Value Then
                        .VlDescontoGeral = daDReader.Item("Vl_DescontoGeral")
                    Else
                        .VlDescontoGeral = 0D
                    End If
                    If daDReader.Item("Vl_Frete") IsNot DBNull.Value Then
                        .VlFrete = daDReader.Item("Vl_Frete")
                    Else
                        .VlFrete = 0D
                    End If
                    If daDReader.Item("Vl_FreteCTRC") IsNot DBNull.Value Then
                        .VlFreteCTRC = daDReader.Item("Vl_FreteCTRC")
                    Else
                        .VlFreteCTRC = 0D
                    End If
                    If daDReader.Item("Vl_Icms") IsNot DBNull.Value Then
                        .VlIcms = daDReader.Item("Vl_Icms")
                    Else
                        .VlIcms = 0D
                    End If
                    If daDReader.Item("Vl_IcmsST") IsNot DBNull.Value Then
                        .VlIcmsST = daDReader.Item("Vl_IcmsST")
                    Else
                        .VlIcmsST = 0D
                    End If
                    If daDReader.Item("Vl_IPI") IsNot DBNull.Value Then
                        .VlIPI = daDReader.Item("Vl_IPI")
                    Else
                        .VlIPI = 0D
                    End If
                    If daDReader.Item("Vl_OutrasDespesas") IsNot DBNull.Value Then
                        .VlOutrasDespesas = daDReader.Item("Vl_OutrasDespesas")
                    Else
                        .VlOutrasDespesas = 0D
                    End If
                    If daDReader.Item("Vl_Seguro") IsNot DBNull.Value Then
                        .VlSeguro = daDReader.Item("Vl_Seguro")
                    Else
                        .VlSeguro = 0D
                    End If
                    If daDReader.Item("Vl_Total") IsNot DBNull.Value Then
                        .VlTotal = daDReader.Item("Vl_Total")
                    Else
                        .VlTotal = 0D
                    End If
                    If daDReader.Item("Vl_TotProd") IsNot DBNull.Value Then
                        .VlTotProd = daDReader.Item("Vl_TotProd")
                    Else
                        .VlTotProd = 0D
                    End If
                    ' Supplier and carrier names are read from the same result row, so the DAL
                    ' query must return them alongside the note columns.
                    If daDReader.Item("Nm_Fornecedor") IsNot DBNull.Value Then
                        .NmFornecedor = daDReader.Item("Nm_Fornecedor")
                    Else
                        .NmFornecedor = String.Empty
                    End If
                    If daDReader.Item("Ds_ChaveNfeOrigem") IsNot DBNull.Value Then
                        .DsChaveNfeOrigem = daDReader.Item("Ds_ChaveNfeOrigem")
                    Else
                        .DsChaveNfeOrigem = String.Empty
                    End If
                    If daDReader.Item("Ds_MotivoRejeicao") IsNot DBNull.Value Then
                        .DsMotivoRejeicao = daDReader.Item("Ds_MotivoRejeicao")
                    Else
                        .DsMotivoRejeicao = String.Empty
                    End If
                    If daDReader.Item("Ds_ProtocoloCancelamento") IsNot DBNull.Value Then
                        .DsProtocoloCancelamento = daDReader.Item("Ds_ProtocoloCancelamento")
                    Else
                        .DsProtocoloCancelamento = String.Empty
                    End If
                    If daDReader.Item("Ds_ProtocoloNfe") IsNot DBNull.Value Then
                        .DsProtocoloNfe = daDReader.Item("Ds_ProtocoloNfe")
                    Else
                        .DsProtocoloNfe = String.Empty
                    End If
                    If daDReader.Item("Ic_Cancelada") IsNot DBNull.Value Then
                        .IcCancelada = daDReader.Item("Ic_Cancelada")
                    Else
                        .IcCancelada = False
                    End If
                    If daDReader.Item("Nm_Observacao") IsNot DBNull.Value Then
                        .NmObservacao = daDReader.Item("Nm_Observacao")
                    Else
                        .NmObservacao = String.Empty
                    End If
                    If daDReader.Item("No_StatusNFe") IsNot DBNull.Value Then
                        .NoStatusNFe = daDReader.Item("No_StatusNFe")
                    Else
                        .NoStatusNFe = 0
                    End If
                    If daDReader.Item("Vl_FCP") IsNot DBNull.Value Then
                        .VlFCP = daDReader.Item("Vl_FCP")
                    Else
                        .VlFCP = 0D
                    End If
                    If daDReader.Item("Vl_FCPST") IsNot DBNull.Value Then
                        .VlFCPST = daDReader.Item("Vl_FCPST")
                    Else
                        .VlFCPST = 0D
                    End If
                    If daDReader.Item("Vl_FCPSTRet") IsNot DBNull.Value Then
                        .VlFCPSTRet = daDReader.Item("Vl_FCPSTRet")
                    Else
                        .VlFCPSTRet = 0D
                    End If
                    If daDReader.Item("Nm_Transportador") IsNot DBNull.Value Then
                        .NmTransportador = daDReader.Item("Nm_Transportador")
                    Else
                        .NmTransportador = String.Empty
                    End If
                    If daDReader.Item("Ds_MesAnoReferencia") IsNot DBNull.Value Then
                        .DsMesAnoReferencia = daDReader.Item("Ds_MesAnoReferencia")
                    Else
                        .DsMesAnoReferencia = String.Empty
                    End If
                    ' Last column mapped; a null checksum loads as 0, the same value as a stored
                    ' zero.
                    If daDReader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = daDReader.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With


                ' Objects are added in reader order, so the list keeps whatever ordering the DAL
                ' query produces.
                NotaEntradaBOList.Add(NotaEntradaBO)
            End While
        Catch Ex As Exception
            Throw Ex
        Finally
            ' Runs on both success and failure, so the connection opened at the start of the
            ' method is released every time, including when the permission check or the DAL call
            ' throws.
            BDados.FecharConexao()
            ' The reader is closed only when the DAL actually returned one; if the failure
            ' happened earlier, daDReader is still Nothing and is skipped.
            If daDReader IsNot Nothing Then daDReader.Close()
        End Try

        ' Returns after Finally has closed the connection. The BO objects keep their reference to
        ' BDados, but their data was already copied out of the reader.
        Return NotaEntradaBOList
    End Function


#End Region

#Region "Objetos 'DAO.BP' Filhos"

    ''' <summary>
    ''' Child business objects kept per instance alongside _BDados; neither constructor assigns
    ''' them, so each starts as Nothing.
    ''' </summary>
    Private _kardexBP As KardexBP

    ''' <summary>
    ''' These follow the same rule as _kardexBP: they start as Nothing and only a later assignment
    ''' gives them a value.
    ''' </summary>
    Private _LanContaGerencialBP As LanContaGerencialBP
    Private _DescargaBP As DescargaBP
    Private _ContaAPagarBP As ContaAPagarBP
    Private _ItemNotaEntradaBP As ItemNotaEntradaBP

#End Region

End Class
