''' <summary>
''' Clean-up of typed fields before they are validated or stored.
''' </summary>
Public Class ValidarCampo

    ''' <summary>
    ''' Removes the marks of CPF, CNPJ, CEP and phone masks (. - / ( ) and spaces), e.g.
    ''' "123.456.789-09" gives "12345678909".
    ''' </summary>
    Public Shared Function RetirarMarcadores(ByVal DsCampo As String) As String
        If DsCampo Is Nothing Then Return String.Empty
        Return New String(DsCampo.Where(Function(Caracter) ".-/() ".IndexOf(Caracter) = -1).ToArray())
    End Function

    Public Shared Function RemoveAcentos(ByVal DsCampo As String) As String
        Return Texto.RemoveAcentos(DsCampo)
    End Function

    ''' <summary>
    ''' Keeps only letters and digits.
    ''' </summary>
    Public Shared Function RetirarCaracterEspeciais(ByVal DsCampo As String) As String
        Return Texto.SubstituiCaracteresEspeciais(DsCampo)
    End Function

End Class
