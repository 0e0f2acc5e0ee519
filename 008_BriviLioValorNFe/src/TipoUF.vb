''' <summary>
''' UF codes as the IBGE numbers that go into cUF, cOrgao and cUFAutor. GetURL resolves only the
''' named members; AN (91) is the national environment used for events.
''' </summary>
Public Enum TipoUF
    MG = 31
    GO = 52
    DF = 53
    AN = 91
End Enum
