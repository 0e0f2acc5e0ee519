''' <summary>
''' Declares data access for EDI sales summaries: a query over credit date, card administrator,
''' file, bank details, establishment and summary number or type, plus lookup, insert, update,
''' delete, existence and checksum calls.
''' </summary>
Public Interface IResumoDeVendaEDIDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' DtCredito is a String defaulting to "", unlike the DateTime credit date in the installment
    ''' interface. The other criteria default to 0.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal DtCredito As String = "",
                        Optional ByVal IdAdministradoraCartao As Integer = 0,
                        Optional ByVal IdArquivoEDI As Integer = 0,
                        Optional ByVal IdResumoDeVenda As Integer = 0,
                        Optional ByVal NoAgencia As Integer = 0,
                        Optional ByVal NoBanco As Integer = 0,
                        Optional ByVal NoConta As Integer = 0,
                        Optional ByVal NoEstabelecimento As Integer = 0,
                        Optional ByVal NoResumoDeVenda As Integer = 0,
                        Optional ByVal NoTipoResumoVenda As Integer = 0) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' Lookup, delete, existence and checksum receive only BDados, so no argument picks the
    ''' summary.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef ResumoDeVendaEDIBO As ResumoDeVendaEDIBO)
    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef ResumoDeVendaEDIBO As ResumoDeVendaEDIBO)
    Sub _excluir(ByRef BDados As BancoDeDados)
    Function _existe(ByRef BDados As BancoDeDados) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados) As Integer
End Interface
