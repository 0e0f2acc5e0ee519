''' <summary>
''' Kinds of expense (Despesa.No_TipoDespesa) the system itself creates. Frete is the value
''' CTRCBP writes for a freight expense; FolhaDePagamento marks the expense FolhaDePagamentoBO
''' creates for a payroll sheet.
''' </summary>
Public Enum TipoDespesaEnum
    Frete = 100
    FolhaDePagamento = 101
End Enum
