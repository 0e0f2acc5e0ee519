Namespace VO
    ''' <summary>
    ''' Auto-implemented properties only, each with a hidden backing field and no logic. Strings
    ''' start as Nothing, numbers at zero and both dates at the minimum Date value. Nothing checks
    ''' that Parcela lies between 1 and TotalDeParcelas, or that DataVencimento is not earlier than
    ''' DataVenda.
    ''' </summary>
    Public Class VendaConciflexVO
        Public Property Produto() As String
        Public Property DescricaoTipoProduto() As String
        Public Property CodigoAutorizacao() As String
        Public Property IdentificadorPagamento() As String
        Public Property DataVenda() As Date
        Public Property DataVencimento() As Date
        Public Property ValorVendaParcela() As Decimal
        Public Property ValorLiquidoParcela() As Decimal
        Public Property TotalVenda() As Decimal
        Public Property Taxa() As Decimal
        Public Property Parcela() As Integer
        Public Property TotalDeParcelas() As Integer
        Public Property NSU() As String
        Public Property TID() As String
        Public Property Terminal() As String
        Public Property MeioCaptura() As String
        Public Property DsMeioCaptura() As String
        Public Property Operadora() As String
        Public Property Modalidade() As String
    End Class
End Namespace
