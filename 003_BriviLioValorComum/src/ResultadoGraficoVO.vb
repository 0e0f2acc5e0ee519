''' <summary>
''' Same shape as ResultadoDecimalVO, with the Decimal named Resultado. It starts at 0 and
''' DsResultadoErro at Nothing.
''' </summary>
Public Class ResultadoGraficoVO

    Private _resultado As Decimal
    Public Property Resultado As Decimal
        Get
            Return _resultado
        End Get
        Set(value As Decimal)
            _resultado = value
        End Set
    End Property

    Private _DsResultadoErro As String
    Public Property DsResultadoErro As String
        Get
            Return _DsResultadoErro
        End Get
        Set(value As String)
            _DsResultadoErro = value
        End Set
    End Property

End Class
