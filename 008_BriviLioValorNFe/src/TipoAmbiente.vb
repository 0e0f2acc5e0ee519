''' <summary>
''' SEFAZ environment; the numeric value is the tpAmb code ("1" production, "2" homologation).
''' </summary>
Public Enum TipoAmbiente
    Producao = 1
    Homologacao = 2
    ' Other name the callers use for the same environment.
    Homologação = Homologacao
End Enum
