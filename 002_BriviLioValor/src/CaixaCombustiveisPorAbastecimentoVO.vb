''' <summary>
''' One fuelling of a cash session (CaixaBP.ConsultarVendaCaixaCombustiveisPorAbastecimento).
''' </summary>
Public Class CaixaCombustiveisPorAbastecimentoVO

    Public Property CdBico As Integer
    Public Property NmProduto As String
    Public Property CdAbastecimento As Integer
    Public Property TpOrigemRegistro As Integer
    Public Property DtTermino As Date
    Public Property NoContador As Integer
    Public Property QtLitros As Decimal
    Public Property VlPreco As Decimal
    Public Property VlTotal As Decimal
    Public Property NoEncerranteFechamento As Decimal
    Public Property NmPessoa As String
    Public Property CdCaixaBaixa As Integer
    Public Property NmFuncionarioAfericao As String
    Public Property DsDocumentoFiscal As String
    ''' <summary>
    ''' DtEmissao is a value-type Date, so it cannot be empty. Left unset, it reads as the Date
    ''' default. VlTotal, like the other amounts, is kept as read and is not derived from QtLitros
    ''' and VlPreco.
    ''' </summary>
    Public Property DtEmissao As Date
    Public Property NmFrentista As String

End Class
