''' <summary>
''' Declares the data-access contract for records that link an NCM subposition to a CEST code. The
''' key is the CEST code plus chapter, position and subposition. Reads return open DbDataReaders,
''' writes take a NCMSubPosicaoCESTBO, and checksums are kept per record and per table.
''' </summary>
Public Interface INCMSubPosicaoCESTDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdCEST As String = "", _
                        Optional CdNCMCapitulo As Integer = -1, _
                        Optional CdNCMPosicao As Integer = -1, _
                        Optional CdNCMSubPosicao As Integer = -1) As Data.Common.DbDataReader
    ''' <summary>
    ''' Every keyed method takes the four key parts ByRef in this order. Passing an expression
    ''' instead of a variable makes Visual Basic pass a temporary copy, so any change the method
    ''' makes is lost.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubPosicao As Integer) As Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef NCMSubPosicaoCESTBO As NCMSubPosicaoCESTBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef NCMSubPosicaoCESTBO As NCMSubPosicaoCESTBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubPosicao As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubPosicao As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubPosicao As Integer) As Integer
    ''' <summary>
    ''' The record checksum pair takes the whole BO, so the BO must hold the key fields.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMSubPosicaoCESTBO As NCMSubPosicaoCESTBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMSubPosicaoCESTBO As NCMSubPosicaoCESTBO) As Boolean
End Interface
