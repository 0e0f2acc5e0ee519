''' <summary>
''' Declares data access for card-sale records keyed by CdPessoaUsuaria and CdVendaCartao, with
''' standard members, PAF checksum members and three extra operations. Two of those return an
''' Integer and locate sales by a different key: either a fiscal-receipt tuple, or a note type and
''' number. The third returns a reader over a date range.
''' </summary>
Public Interface IVendaCartaoDAL

#Region "Metodos Padrão"

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    Function _consultar(ByRef BDados As BancoDeDados, Optional CdPessoaUsuaria As Integer = 0, Optional CdVendaCartao As Integer = 0) As Data.Common.DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdVendaCartao As Integer) As Data.Common.DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef VendaCartaoBO As VendaCartaoBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef VendaCartaoBO As VendaCartaoBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdVendaCartao As Integer)

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdVendaCartao As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdVendaCartao As Integer) As Integer

#End Region

#Region "PAF"

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef VendaCartaoBO As VendaCartaoBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef VendaCartaoBO As VendaCartaoBO) As Boolean

#End Region

    ''' <summary>
    ''' Takes, ByVal, the same four receipt fields that IVenda uses to identify a sale.
    ''' </summary>
    Function _atualizaVendaCartao(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtEmissao As Date, ByVal NoCupomFiscal As Integer, ByVal NoImpressora As Byte) As Integer

    Function _atualizaVendaCartaoNotaSaida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As Integer


    ''' <summary>
    ''' Returns a DbDataReader for the period from DtInicial to DtFinal; the caller should close it
    ''' when done reading.
    ''' </summary>
    Function _conciliacaoVendaCartao(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, DtInicial As Date, DtFinal As Date) As Data.Common.DbDataReader

End Interface
