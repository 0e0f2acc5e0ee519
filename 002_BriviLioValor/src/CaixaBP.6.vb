' Builds the cash-summary rows for one cash register by opening the database connection, passing
' every argument unchanged to one of two private generators chosen by the user company's
' analytical cash report type, and closing the connection afterwards.
Imports BriviLio.Valor.Comum

Partial Public Class CaixaBP

#Region "Listagem [ Resumo de caixa ]"

    Public Function GerarDadosParaResumoDeCaixa(CdPessoaUsuaria As Integer, CdCaixa As Integer, VlSobraSangria As Decimal, VlFaltaSangria As Decimal, VlOutrosCreditos As Decimal, VlOutrosDebitos As Decimal, VlTotCreditos As Decimal,
                                                 VlTotDebitos As Decimal, IcSeraImpressoEmECF As Boolean, IcDetalharSuprimentos As Boolean) As List(Of Comum.ResumoDeCaixaTipoVO)

        Dim resumoDeCaixa As New List(Of ResumoDeCaixaTipoVO)

        Try
            BDados.AbrirConexao()

            ' Only the value 2 selects the second layout; any other value, such as 0 or 1, falls
            ' through to the first.
            If Contexto.EmpresaUsuariaBO.NoTipoRelatorioAnaliticoDoCaixa = 2 Then
                resumoDeCaixa = _gerarDadosParaResumoDeCaixaTipo2(CdPessoaUsuaria, CdCaixa, VlSobraSangria, VlFaltaSangria, VlOutrosCreditos, VlOutrosDebitos, VlTotCreditos,
                                                 VlTotDebitos, IcSeraImpressoEmECF, IcDetalharSuprimentos)
            Else
                resumoDeCaixa = _gerarDadosParaResumoDeCaixaTipo1(CdPessoaUsuaria, CdCaixa, VlSobraSangria, VlFaltaSangria, VlOutrosCreditos, VlOutrosDebitos, VlTotCreditos,
                                                 VlTotDebitos, IcSeraImpressoEmECF, IcDetalharSuprimentos)
            End If

        Catch e As Exception
            Throw e
        Finally
            ' Runs even when a generator throws, so the connection opened above is closed on every
            ' path.
            BDados.FecharConexao()
        End Try

        Return resumoDeCaixa

    End Function

#End Region

End Class
