''' <summary>
''' Declares data access for SequenciadorGeral entries, each keyed only by the string NmAtributo
''' with no CdPessoaUsuaria. It offers the standard query, read, write and checksum members plus PAF
''' checksum routines for one record or the whole table.
''' </summary>
Public Interface ISequenciadorGeralDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' The only filter is NmAtributo, with the empty string as its default.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional ByVal NmAtributo As String = "") As System.Data.Common.DbDataReader
    ''' <summary>
    ''' The key is a string passed ByRef, so an implementation could replace the caller's string
    ''' reference.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef NmAtributo As String) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef SequenciadorGeralBO As SequenciadorGeralBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef SequenciadorGeralBO As SequenciadorGeralBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef NmAtributo As String)
    Function _existe(ByRef BDados As BancoDeDados, ByRef NmAtributo As String) As Boolean
    ''' <summary>
    ''' Returns the stored Integer checksum for the named entry.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef NmAtributo As String) As Integer

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef SequenciadorGeralBO As SequenciadorGeralBO)
    ''' <summary>
    ''' Takes only the connection and covers every entry at once.
    ''' </summary>
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    ''' <summary>
    ''' Takes the business object instead of NmAtributo, so that object must hold the key.
    ''' </summary>
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
     ByRef SequenciadorGeralBO As SequenciadorGeralBO) As Boolean
End Interface
