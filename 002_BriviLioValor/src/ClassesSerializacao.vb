' Plain classes whose public fields carry sale cancellation, post-sale, product integration, code
' validation and voucher data, with return classes that mirror what comes back. None of them holds
' behaviour. Newtonsoft.Json serializes public fields under their exact names, so renaming a field
' changes its JSON member name, and a deserialized object is only as complete as the incoming
' JSON.
Imports Newtonsoft.Json

Public Class CancelarVenda
    Public tokenIntegracao As String
    Public chaveAutenticacao As String
End Class

Public Class PosVenda

    Public tokenIntegracao As String
    Public chaveAutenticacao As String
    Public linkDocumentoFiscal As String

End Class

Public Class IntegracaoProduto

    Public identificadorExternoProduto As String
    Public descricaoProduto As String
    Public modalidadeProduto As String
    Public codigoEmpresa As String
    Public tokenIntegracao As String
    ''' <summary>
    ''' This Decimal is not nullable, so an unset product value is sent as 0 rather than left out.
    ''' </summary>
    Public valor As Decimal
    Public status As String
    Public codigoBarras As String
    Public ncm As String
    Public anp As String

End Class

Public Class RetornoIntegracaoProduto

    Public identificadorExternoProduto As String
    Public descricaoProduto As String
    Public ncm As String
    Public anp As String
    Public codigoBarras As String
    ''' <summary>
    ''' Unlike IntegracaoProduto.valor, this is a String, so the returned value stays as text and a
    ''' caller must parse it before doing arithmetic.
    ''' </summary>
    Public valor As String
    Public status As String
    Public acao As String

End Class

Public Class RetornoPosVenda

    Public codigoValidacao As String
    ''' <summary>
    ''' Nullable amounts let a missing or null JSON value stay Nothing instead of reading as zero,
    ''' so callers must check HasValue before using them.
    ''' </summary>
    Public valorPorUnidade As Nullable(Of Decimal)
    Public valorPorUnidadeDesconto As Nullable(Of Decimal)
    Public valorDescontoTotal As Nullable(Of Decimal)
    Public valorVendaTotal As Nullable(Of Decimal)
    Public quantidade As Nullable(Of Decimal)
    Public nomeCliente As String
    Public chaveAutenticacao As String
    Public identificadorExternoProduto As String

End Class

Public Class RetornoValidarCodigo

    Public codigoValidacao As String
    Public valorPorUnidade As Nullable(Of Decimal)
    Public valorPorUnidadeDesconto As Nullable(Of Decimal)
    Public valorDescontoTotal As Nullable(Of Decimal)
    Public valorVendaTotal As Nullable(Of Decimal)
    Public quantidade As Nullable(Of Decimal)
    Public nomeCliente As String
    Public chaveAutenticacao As String
    Public placa As String
    Public cpf As String
    ''' <summary>
    ''' Nullable flags keep an absent answer apart from False, so treating Nothing as False is a
    ''' choice the caller has to make explicitly.
    ''' </summary>
    Public isAceitaCPF As Nullable(Of Boolean)
    Public isEmiteDocumentoFiscal As Nullable(Of Boolean)
    Public parametroOpcional As String
    Public identificadorExternoProduto As String
    Public tipoCodigo As String
    Public formaPagamento As String
    Public quantidadeParcela As Nullable(Of Integer)

End Class

Public Class RetornoVoucher

    Public codigo As String
    ''' <summary>
    ''' Generation and expiry times stay as strings, so comparing them as dates needs parsing in a
    ''' known format first.
    ''' </summary>
    Public dataHoraGeracao As String
    Public dataHoraExpiracao As String

End Class

Public Class ValidarCodigo

    Public codigoColaborador As Integer
    Public emailColaborador As String
    Public nomeColaborador As String
    Public senhaColaborador As String
    Public codigoValidacao As String
    Public valorVenda As Decimal
    Public quantidade As Decimal
    Public codigoEmpresa As String
    Public tokenIntegracao As String
    Public identificadorExternoProduto As String
    Public dataVenda As String
    Public horaVenda As String
    Public identificadorExternoFormaPagamento As String
    Public descricaoFormaPagamento As String
    Public parametroOpcional As String
    ''' <summary>
    ''' The name is kept as spelled because it is also the JSON member name.
    ''' </summary>
    Public contigencia As Boolean
    Public valorPorUnidadeDesconto As Decimal
    Public valorDescontoTotal As Decimal
    Public regraInterna As Boolean

End Class

Public Class Voucher

    Public idGrupoDesconto As String
    Public senha As String
    Public identificadorExterno As String

End Class
