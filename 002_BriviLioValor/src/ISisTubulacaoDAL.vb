''' <summary>
''' Declares data access for SisTubulacao records keyed by CdPessoaUsuaria plus a Byte
''' CdSisTubulacao. It combines the standard members and PAF checksum routines with two reporting
''' queries: one that reconciles stock for a date, and one that lists the piping systems of a
''' product for a DtLmc date.
''' </summary>
Public Interface ISisTubulacaoDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' CdSisTubulacao is a Byte, limited to 0 to 255, and defaults to 0 like CdPessoaUsuaria.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdSisTubulacao As Byte = 0) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' Key pair order is CdPessoaUsuaria then CdSisTubulacao, repeated by every single-record
    ''' member.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSisTubulacao As Byte) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef SisTubulacaoBO As SisTubulacaoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef SisTubulacaoBO As SisTubulacaoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSisTubulacao As Byte)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSisTubulacao As Byte) As Boolean
    ''' <summary>
    ''' Returns the stored Integer checksum for the keyed record.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSisTubulacao As Byte) As Integer

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef SisTubulacaoBO As SisTubulacaoBO)
    ''' <summary>
    ''' Table-wide update that takes only the connection.
    ''' </summary>
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    ''' <summary>
    ''' Validates one record through its business object.
    ''' </summary>
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
     ByRef SisTubulacaoBO As SisTubulacaoBO) As Boolean

    ''' <summary>
    ''' Arguments are ByVal and the result is a reader of rows for the single DtConciliacao day.
    ''' </summary>
    Function _conciliacaoEstoqueSisTubulacao(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtConciliacao As Date) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' CdSisTubulacao is an optional Integer here, defaulting to 0, while the key members take it
    ''' as a Byte, so a value above 255 cannot match any key.
    ''' </summary>
    Function _sistemasDeTubulacaoDoProduto(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal DtLmc As Date, Optional ByVal CdSisTubulacao As Integer = 0) As System.Data.Common.DbDataReader

End Interface
