''' <summary>
''' Declares database access for card-sale electronic statement parameter rows. Their key is the
''' triple CdPessoaUsuaria, NmAdministradoraCartao and NmBandeira, in that order. _obter, _excluir,
''' _existe and _obterNoCheckSum each take that same triple. _consultar accepts the triple as
''' optional filters, and insert and update take the whole BO. Changing the key means changing all
''' of these signatures together.
''' </summary>
Public Interface IParametroExtratoEletronicoVendaCartaoEDIDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Function _consultar(ByRef BDados As BancoDeDados, _
                               Optional ByVal CdPessoaUsuaria As Integer = 0, _
                               Optional ByVal NmAdministradoraCartao As String = "", _
                               Optional ByVal NmBandeira As String = "") As System.Data.Common.DbDataReader
    ''' <summary>
    ''' Two key parts are Strings passed ByRef. If a literal or expression is passed, VB sends a
    ''' temporary, so any value the implementation writes back is lost to the caller.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, _
                           ByRef CdPessoaUsuaria As Integer, _
                           ByRef NmAdministradoraCartao As String, _
                           ByRef NmBandeira As String) As System.Data.Common.DbDataReader


    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroExtratoEletronicoVendaCartaoEDIBO As ParametroExtratoEletronicoVendaCartaoEDIBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroExtratoEletronicoVendaCartaoEDIBO As ParametroExtratoEletronicoVendaCartaoEDIBO)
    Sub _excluir(ByRef BDados As BancoDeDados, _
                      ByRef CdPessoaUsuaria As Integer, _
                      ByRef NmAdministradoraCartao As String, _
                      ByRef NmBandeira As String)
    ''' <summary>
    ''' Verifica se o registro existe na tabela
    ''' </summary>       
    Function _existe(ByRef BDados As BancoDeDados, _
                         ByRef CdPessoaUsuaria As Integer, _
                         ByRef NmAdministradoraCartao As String, _
                         ByRef NmBandeira As String) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                             ByRef CdPessoaUsuaria As Integer, _
                             ByRef NmAdministradoraCartao As String, _
                             ByRef NmBandeira As String) As Integer


End Interface
