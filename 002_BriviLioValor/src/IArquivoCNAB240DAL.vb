''' <summary>
''' Declares data access for ArquivoCNAB240 records, keyed by CdArquivoCNAB240 and CdPessoaUsuaria,
''' with BancoDeDados passed by reference. _consultar treats both keys as optional filters whose
''' default is 0, making an explicit 0 equal to omission, while _obter and the remaining members
''' require both keys. Reads arrive as a DbDataReader, and no PAF checksum members appear.
''' </summary>
Public Interface IArquivoCNAB240DAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32
    Function _consultar(
            ByRef BDados As BancoDeDados,
            Optional CdArquivoCNAB240 As Int32 = Nothing,
            Optional CdPessoaUsuaria As Int32 = Nothing
                        ) As Common.DbDataReader
    Function _obter(
            ByRef BDados As BancoDeDados,
            ByRef CdArquivoCNAB240 As Int32,
            ByRef CdPessoaUsuaria As Int32) As Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ArquivoCNAB240BO As ArquivoCNAB240BO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ArquivoCNAB240BO As ArquivoCNAB240BO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdArquivoCNAB240 As Int32, ByRef CdPessoaUsuaria As Int32)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdArquivoCNAB240 As Int32, ByRef CdPessoaUsuaria As Int32) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdArquivoCNAB240 As Int32, ByRef CdPessoaUsuaria As Int32) As Int32
End Interface
