''' <summary>
''' Reads and writes named string values under the current user's BriviLio registry key; reading
''' returns Nothing when the key or value is absent, and Registry.SetValue creates the key if
''' needed.
''' </summary>
Public Class PersisteDadosNoRegistroDoWindos
    Public Shared Function ObtemInformacao(ByVal NmDoRegistro As String) As String
        Dim Resultado As Object = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\BriviLio", NmDoRegistro.ToString(), Nothing)
        Return CType(Resultado, String)
    End Function

    Public Shared Sub PersisteInformacao(ByVal NmDoRegistro As String, ByVal Dado As String)
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\BriviLio", NmDoRegistro.ToString(), Dado)
    End Sub
End Class
