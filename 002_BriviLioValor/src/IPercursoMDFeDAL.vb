''' <summary>
''' Declares database access for MDFe route rows keyed by CdCidade, CdPessoaUsuaria and NoMDFe.
''' Fetch, delete, existence and checksum each take that triple in the same order. _consultar takes
''' the triple plus a sequence number as optional Integer filters, and insert and update take a
''' PercursoMDFeBO.
''' </summary>
Public Interface IPercursoMDFeDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' NoSequenciaPercursoEntrega can be filtered, but it is not in the key taken by _obter,
    ''' _excluir, _existe and _obterNoCheckSum. Those members therefore cannot address rows that
    ''' differ only by it.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                               Optional ByVal CdCidade As Integer = 0, _
                               Optional ByVal CdPessoaUsuaria As Integer = 0, _
                               Optional ByVal NoMDFe As Integer = 0, _
                               Optional ByVal NoSequenciaPercursoEntrega As Integer = 0) As System.Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, _
                           ByRef CdCidade As Integer, _
                           ByRef CdPessoaUsuaria As Integer, _
                           ByRef NoMDFe As Integer) As System.Data.Common.DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef PercursoMDFeBO As PercursoMDFeBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef PercursoMDFeBO As PercursoMDFeBO)
    Sub _excluir(ByRef BDados As BancoDeDados, _
                      ByRef CdCidade As Integer, _
                      ByRef CdPessoaUsuaria As Integer, _
                      ByRef NoMDFe As Integer)
    ''' <summary>
    ''' Verifica se o registro existe na tabela
    ''' </summary>       
    Function _existe(ByRef BDados As BancoDeDados, _
                         ByRef CdCidade As Integer, _
                         ByRef CdPessoaUsuaria As Integer, _
                         ByRef NoMDFe As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                             ByRef CdCidade As Integer, _
                             ByRef CdPessoaUsuaria As Integer, _
                             ByRef NoMDFe As Integer) As Integer

End Interface
