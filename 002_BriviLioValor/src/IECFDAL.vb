''' <summary>
''' Declares CRUD and checksum operations for records keyed by CdPessoaUsuaria and a Byte
''' NoImpressora, so each CdPessoaUsuaria can address at most 256 distinct printer numbers.
''' </summary>
Public Interface IECFDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' NoSerie is a text filter outside the key. _obter and _existe identify a row only by
    ''' CdPessoaUsuaria and NoImpressora.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal NoImpressora As Byte = 0, Optional ByVal NoSerie As String = "") As Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoImpressora As Byte) As Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ECFBO As ECFBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ECFBO As ECFBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoImpressora As Byte)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoImpressora As Byte) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoImpressora As Byte) As Integer
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ECFBO As ECFBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ECFBO As ECFBO) As Boolean
End Interface
