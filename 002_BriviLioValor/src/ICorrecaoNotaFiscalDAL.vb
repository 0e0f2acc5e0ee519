Imports System.Data.Common
''' <summary>
''' Contract for CorrecaoNotaFiscal records keyed by CdCorrecaoNotaFiscal with CdPessoaUsuaria. It
''' adds separate sequence lookups for saída and entrada notes and one last-correction lookup that
''' covers both.
''' </summary>
Public Interface ICorrecaoNotaFiscalDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' The final three optionals have no ByVal keyword, which Visual Basic treats as ByVal anyway.
    ''' The two note-type codes are Bytes limited to 0 through 255, and DtEnvio defaults to Nothing,
    ''' which is DateTime.MinValue.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCorrecaoNotaFiscal As Integer = 0, Optional ByVal CdFornecedor As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoNFEntrada As Byte = 0, Optional ByVal CdTipoNFSaida As Byte = 0, Optional ByVal DtEnvio As Date = Nothing, Optional ByVal NoNotaEntrada As Integer = 0, Optional ByVal NoNotaSaida As Integer = 0, Optional NoSequencialNotaSaida As Integer = 0, Optional NoSequencialNotaEntrada As Integer = 0, Optional NoTipoNotaFiscal As Integer = 0) As DbDataReader

    Function _obterNoSequencialCartaCorrecaoNotaSaida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByRef NoNotaNotaSaida As Integer) As Integer

    Function _obterNoSequencialCartaCorrecaoNotaEntrada(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByRef NoNotaEntrada As Integer) As Integer

    Function _obter(ByRef BDados As BancoDeDados, ByRef CdCorrecaoNotaFiscal As Integer, ByRef CdPessoaUsuaria As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef CorrecaoNotaFiscalBO As CorrecaoNotaFiscalBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef CorrecaoNotaFiscalBO As CorrecaoNotaFiscalBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCorrecaoNotaFiscal As Integer, ByRef CdPessoaUsuaria As Integer)

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdCorrecaoNotaFiscal As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCorrecaoNotaFiscal As Integer, ByRef CdPessoaUsuaria As Integer) As Integer

    ''' <summary>
    ''' Both note numbers are optional and default to 0, so one method accepts a saída number, an
    ''' entrada number or neither. It returns a String, unlike the Integer sequence lookups above.
    ''' </summary>
    Function _obterUltimaCartaCorrecao(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, Optional ByVal NoNotaSaida As Integer = 0, Optional ByVal NoNotaEntrada As Integer = 0) As String

End Interface
