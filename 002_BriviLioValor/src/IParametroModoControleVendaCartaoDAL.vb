''' <summary>
''' Declares database access for card-sale control-mode parameter rows keyed by two Integers,
''' CdPessoaUsuaria and NoModoControleVendaCartao. Fetch, delete, existence and checksum each take
''' that pair in the same order. _consultar takes the pair as optional filters defaulting to 0, and
''' insert and update take a ParametroModoControleVendaCartaoBO.
''' </summary>
Public Interface IParametroModoControleVendaCartaoDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Function _consultar(ByRef BDados As BancoDeDados, _
                               Optional ByVal CdPessoaUsuaria As Integer = 0, _
                               Optional ByVal NoModoControleVendaCartao As Integer = 0) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' Both key parts are passed ByRef. A call with literal arguments therefore gets temporaries
    ''' and never sees a value written back.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, _
                           ByRef CdPessoaUsuaria As Integer, _
                           ByRef NoModoControleVendaCartao As Integer) As System.Data.Common.DbDataReader
   

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroModoControleVendaCartaoBO As ParametroModoControleVendaCartaoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroModoControleVendaCartaoBO As ParametroModoControleVendaCartaoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, _
                      ByRef CdPessoaUsuaria As Integer, _
                      ByRef NoModoControleVendaCartao As Integer)
    ''' <summary>
    ''' Verifica se o registro existe na tabela
    ''' </summary>       
    Function _existe(ByRef BDados As BancoDeDados, _
                         ByRef CdPessoaUsuaria As Integer, _
                         ByRef NoModoControleVendaCartao As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                             ByRef CdPessoaUsuaria As Integer, _
                             ByRef NoModoControleVendaCartao As Integer) As Integer
    
End Interface
