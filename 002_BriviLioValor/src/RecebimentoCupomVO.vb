' Describes the RecebimentoCupom table to the BuscaVO base: its name, a five-column composite key
' and two ordinary columns, each with a type. The key columns match the five parameters of
' RecebimentoCupomBP.Obter, and No_Impressora is the only byte-typed field.
Option Explicit On

''' <summary>
''' Classe de VO de associação da tabela RecebimentoCupom
''' </summary>
Friend Class RecebimentoCupomVO
    Inherits Comum.BuscaVO

    Friend Sub New()
        MyBase.New()
        nomeTabela = "RecebimentoCupom"
        camposPK.Add(New Comum.CampoTabelaVO("Cd_PessoaUsuaria", Comum.Enumerador.TipoCampo._inteiro))
        camposPK.Add(New Comum.CampoTabelaVO("Dt_Emissao", Comum.Enumerador.TipoCampo._DataHora))
        camposPK.Add(New Comum.CampoTabelaVO("No_CupomFiscal", Comum.Enumerador.TipoCampo._inteiro))
        camposPK.Add(New Comum.CampoTabelaVO("No_Impressora", Comum.Enumerador.TipoCampo._ByteInt))
        camposPK.Add(New Comum.CampoTabelaVO("No_Recebimento", Comum.Enumerador.TipoCampo._inteiro))

        camposTabela.Add(New Comum.CampoTabelaVO("Ic_Sincronizado", Comum.Enumerador.TipoCampo._Boolean))
        camposTabela.Add(New Comum.CampoTabelaVO("No_CheckSum", Comum.Enumerador.TipoCampo._inteiro))
    End Sub
End Class
