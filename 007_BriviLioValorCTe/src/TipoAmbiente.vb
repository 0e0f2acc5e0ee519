''' <summary>
''' SEFAZ environment chosen by the program. The values follow TAmb (Item1 = 0 production, Item2 = 1
''' homologation), since DadosConhecimento.TAmb carries this value straight into ide.tpAmb.
''' </summary>
Public Enum TipoAmbiente As Integer
    Producao = 0
    Homologacao = 1
End Enum
