''' <summary>
''' Declares the data-access contract for records that link an NF-e to an MDF-e, keyed by user, NF-e
''' key string and MDF-e number. It offers a query, a keyed read, insert, update, delete, an
''' existence test and a checksum-number lookup.
''' </summary>
Public Interface INfeMDFeDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdPessoaUsuaria As Integer = 0, _
                        Optional DsChaveNFe As String = "", _
                        Optional NoMDFe As Integer = 0) As Data.Common.DbDataReader
    ''' <summary>
    ''' Filters in the query default to 0 or the empty string, and an empty key string cannot be
    ''' searched for explicitly.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsChaveNFe As String, ByRef NoMDFe As Integer) As Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef NfeMDFeBO As NfeMDFeBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef NfeMDFeBO As NfeMDFeBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsChaveNFe As String, ByRef NoMDFe As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsChaveNFe As String, ByRef NoMDFe As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsChaveNFe As String, ByRef NoMDFe As Integer) As Integer
End Interface
