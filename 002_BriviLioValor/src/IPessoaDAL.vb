''' <summary>
''' Declares database access for person rows keyed by the Integer CdPessoa. It offers a lookup by
''' several text fields and a keyed fetch as DbDataReader, insert and update from PessoaBO, delete,
''' an existence test and an Integer checksum. It also has a single-String lookup for a person's
''' document number. Four PAF checksum routines work per record, from a PessoaBO, or per table, from
''' the connection only.
''' </summary>
Public Interface IPessoaDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Apart from CdPessoa, every filter is a String defaulting to empty. These include the
    ''' document fields CdCgcCpf and CdIEstRg, two street fields, the name and the telephone.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                               Optional ByVal CdPessoa As Integer = 0, _
                               Optional ByVal CdCgcCpf As String = "", _
                               Optional ByVal CdIEstRg As String = "", _
                               Optional ByVal NmLogradouro As String = "", _
                               Optional ByVal NmLogradouroCob As String = "", _
                               Optional ByVal NmPessoa As String = "", _
                               Optional ByVal CdTelefone As String = "") As System.Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, _
                    ByRef CdPessoa As Integer) As System.Data.Common.DbDataReader
       

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef PessoaBO As PessoaBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef PessoaBO As PessoaBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer)
    
    ''' <summary>
    ''' Verifica se o registro existe na tabela
    ''' </summary>       
    Function _existe(ByRef BDados As BancoDeDados, _
                        ByRef CdPessoa As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                             ByRef CdPessoa As Integer) As Integer
    

    ''' <summary>
    ''' This takes CdPessoa ByVal, unlike _obter, and returns a plain String instead of a reader.
    ''' </summary>
    Function _obterCnpjOuCPF(ByRef BDados As BancoDeDados, _
                    ByVal CdPessoa As Integer) As String

    ' Rotinas do PAF
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PessoaBO As PessoaBO)
    ''' <summary>
    ''' This takes only the connection, while the record-level routine needs a PessoaBO.
    ''' </summary>
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PessoaBO As PessoaBO) As Boolean

End Interface
