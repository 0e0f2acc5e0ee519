''' <summary>
''' Transações com Boletos, utilizado para registro e confirmação
''' </summary>
Public Class BoletoTransacao
#Region "Propriedades"
#Region "Chave"
    ''' <summary>
    ''' Chave primária do BoletoTransacao
    ''' </summary>
    Public Property Chave As Integer

#End Region

#Region "IdLoteRemessa"
    ''' <summary>
    ''' Integer properties such as IdLoteRemessa hold 0 until assigned, so a stored 0 cannot be told
    ''' apart from a value that was never set.
    ''' </summary>
    Public Property IdLoteRemessa As Integer

#End Region

#Region "Id"
    Public Property Id As Integer

#End Region

#Region "NumeroOperacao"
    ''' <summary>
    ''' String properties start as Nothing until assigned, so readers should test for Nothing before
    ''' calling members on them.
    ''' </summary>
    Public Property NumeroOperacao As String

#End Region

#Region "CodigoOcorrencia"
    Public Property CodigoOcorrencia As Integer

#End Region

#Region "DescricaoOcorrencia"
    Public Property DescricaoOcorrencia As String

#End Region

#Region "DataOcorrencia"
    ''' <summary>
    ''' Date is a value type, so an unassigned DataOcorrencia or DataVencimento holds Date.MinValue
    ''' rather than Nothing.
    ''' </summary>
    Public Property DataOcorrencia As Date

#End Region

#Region "TipoTransacao"
    Public Property TipoTransacao As String

#End Region

#Region "NumeroDocumento"
    Public Property NumeroDocumento As String

#End Region

#Region "NumeroControle"
    Public Property NumeroControle As String

#End Region

#Region "CarteiraNumero"
    Public Property CarteiraNumero As Integer

#End Region

#Region "CarteiraVariacao"
    Public Property CarteiraVariacao As String

#End Region

#Region "DataVencimento"
    Public Property DataVencimento As Date

#End Region

#Region "ValorTitulo"
    Public Property ValorTitulo As Double

#End Region

#Region "TipoComando"
    Public Property TipoComando As String

#End Region

#End Region
End Class
