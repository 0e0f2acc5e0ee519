' Builds, as one string for the caller to execute, a SQL script that creates two nonclustered
' indexes and then sets the minimum permitted version in Parametro to 1541.
Imports BriviLio.Valor.Controlador
Imports System.Text
Imports BriviLio.Valor.Comum

Partial Class ParametroDALSQL


    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte4SQL() As String
        Dim retorno As New StringBuilder

        retorno.AppendLine("CREATE NONCLUSTERED INDEX ResumoEletronicoCartaoEDI01")
        retorno.AppendLine("ON ResumoEletronicoCartaoEDI (Cd_PessoaUsuaria,No_TipoResumoVenda,Cd_AdministradoraCartaoEDI,Cd_BandeiraCartaoEDI,No_ResumoDeVenda,Vl_Bruto,Dt_Credito,Ic_Duplicado)")
        retorno.AppendLine("")

        retorno.AppendLine("CREATE NONCLUSTERED INDEX BaixaRecebivelCartao01")
        retorno.AppendLine("ON BaixaRecebivelCartao (Cd_PessoaUsuaria,Cd_RecebivelCartao)")
        retorno.AppendLine("")

        ' With no WHERE clause, this update writes 1541 to every row of Parametro.
        retorno.AppendLine("UpDate Parametro")
        retorno.AppendLine("Set  No_VersaoMinimaPermitidaRetGerencial = 1541")
        retorno.AppendLine("")

        Return retorno.ToString

    End Function

End Class
