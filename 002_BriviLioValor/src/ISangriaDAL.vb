''' <summary>
''' Declares data access for Sangria records keyed by CdPessoaUsuaria plus CdSangria. It combines
''' standard query and write members with aggregates by CdCaixa and a group of members for the
''' Coleta de Sangria routine, which work through NoColetaDeSangria. Readers are returned open,
''' totals come back as Decimal, and _ajustarSangria is the routine's only write member.
''' </summary>
Public Interface ISangriaDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Date range bounds DtEmissaoInicial and DtEmissaoFinal default to Nothing, meaning
    ''' DateTime.MinValue. CdTipoRecebimento and NoImpressora are Byte, so callers must keep them
    ''' within 0 to 255.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional ByVal CdCaixa As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, _
                        Optional ByVal CdSangria As Integer = 0, Optional ByVal CdTipoRecebimento As Byte = 0, _
                        Optional ByVal CdTipoSangria As Integer = 0, Optional ByVal DtEmissaoInicial As Date = Nothing, _
                        Optional ByVal DtEmissaoFinal As Date = Nothing, Optional ByVal NoAcertoAbastecimento As Integer = 0, _
                        Optional ByVal NoColetaDeSangria As Integer = 0, Optional ByVal NoCoo As Integer = 0, _
                        Optional ByVal NoIdentificacao As Integer = 0, Optional ByVal NoImpressora As Byte = 0, _
                        Optional ByVal NoLancamentoCaixaGeral As Integer = 0) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' Unlike _consultar, this takes only the two key values, ByRef.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSangria As Integer) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef SangriaBO As SangriaBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef SangriaBO As SangriaBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSangria As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSangria As Integer) As Boolean
    ''' <summary>
    ''' Returns the stored checksum for one record, using the same key order as _obter.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSangria As Integer) As Integer
    ''' <summary>
    ''' Keys are ByVal here, so the caller's variables cannot change. The total is returned as a
    ''' Decimal, not as a reader.
    ''' </summary>
    Function _obterValorTotalSagriaDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Decimal
    ''' <summary>
    ''' Takes the same pair of arguments as _obterValorTotalSagriaDoCaixa, but ByRef, and returns
    ''' rows instead of one total.
    ''' </summary>
    Function _sangriaAgrupadoTipoRecebimento(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdCaixa As Integer) As System.Data.Common.DbDataReader
    'Rotina de Coleta de Sangria == Inicio ==========================================================
    Function _consultarColetaSangria(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoColetaDeSangria As Integer, ByVal CdTipoSangria As Integer) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' Takes no CdTipoSangria, unlike _consultarColetaSangria; the result spans one whole
    ''' collection number.
    ''' </summary>
    Function _consultarConferenciaDeColetaDeSangria(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoColetaDeSangria As Integer) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' Returns a reader even though it yields a sum, so the caller reads the values from the
    ''' current row.
    ''' </summary>
    Function _consultarSomaDaColeta(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoColetaDeSangria As Integer) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' Addresses one record by CdPessoaUsuaria plus CdSangria and takes the conferred amount as a
    ''' Decimal, so money values keep exact precision.
    ''' </summary>
    Sub _ajustarSangria(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdSangria As Integer, ByVal VlConferenciaDeSangria As Decimal)
    'Rorina de Coleta de Sangria == Fim =============================================================

End Interface
