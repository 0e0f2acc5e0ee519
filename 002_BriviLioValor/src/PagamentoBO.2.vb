Imports System.Data.Common
Imports System.Transactions

Partial Public Class PagamentoBO


End Class
