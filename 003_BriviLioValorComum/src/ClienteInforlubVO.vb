''' <summary>
''' Bag of public fields with no behaviour. Strings start as Nothing and numeric fields at zero, and
''' nothing checks lengths, formats or ranges.
''' </summary>
Public Class ClienteInforlubVO

    Public TipoRegistro As String
    Public NomeCliente As String
    Public EnderecoCompletoCliente As String
    Public TelefoneFixo As String
    Public TelefoneCelular As String
    Public OdometroVeiculo As Long
    Public DistanciaVeiculoSamanalmente As Integer
    Public NomeAtende As String
    Public DocumentoDoCliente As String
    Public DocumentoDoAtendente As String
    Public ValorDesconto As Decimal
    Public PlacaVeiculo As String
    Public AnoVeiculo As Integer
    Public NomeModelo As String
    Public HashMotor As String
    Public TipoCliente As Integer
    Public SexoCliente As Integer
    Public TelefoneComercialCliente As String
    Public EmailCliente As String
    Public DiaAniversarioCliente As Integer
    Public MesAniversarioCliete As Integer
    Public TipoDocumentoCliente As Integer
    Public EnderecoCliente As String
    Public NumeroEnderecoCliente As Integer
    Public ComplementoEnderecoCliente As String
    Public CEPEnderecoCliente As String
    Public BairroEnderecoCliente As String
    Public CidadeEnderecoCliente As String
    Public EstadoEnderecoCliente As String
    Public PaisEnderecoCliente As String
    Public CodigoPromocao As String
    ''' <summary>
    ''' CRLF is an ordinary String field like the others. It holds whatever a caller assigns and is
    ''' never filled in by this class.
    ''' </summary>
    Public CRLF As String

End Class
