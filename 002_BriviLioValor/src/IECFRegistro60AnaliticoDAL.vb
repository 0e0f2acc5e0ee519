''' <summary>
''' Declares persistence and checksum operations for rows keyed by CdPessoaUsuaria, DsTipoRegistro,
''' DtMovimento and NoImpressora. This is the IECFRegistro60MestreDAL key with DsTipoRegistro added,
''' so several rows may share the master-level triple and differ only by that string.
''' </summary>
Public Interface IECFRegistro60AnaliticoDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Defaults are 0, empty string and #12:00:00 AM#, which equals Date.MinValue, so omitted
    ''' filters and explicit zero-like ones are indistinguishable.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal DsTipoRegistro As String = "", Optional ByVal DtMovimento As Date = #12:00:00 AM#, Optional ByVal NoImpressora As Byte = 0) As Data.Common.DbDataReader
    ''' <summary>
    ''' DtMovimento is a full Date, so any time-of-day part left in the caller's value is passed
    ''' along with the day.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsTipoRegistro As String, ByRef DtMovimento As Date, ByRef NoImpressora As Byte) As Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ECFRegistro60AnaliticoBO As ECFRegistro60AnaliticoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ECFRegistro60AnaliticoBO As ECFRegistro60AnaliticoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsTipoRegistro As String, ByRef DtMovimento As Date, ByRef NoImpressora As Byte)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef DsTipoRegistro As String, ByRef DtMovimento As Date, ByRef NoImpressora As Byte) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsTipoRegistro As String, ByRef DtMovimento As Date, ByRef NoImpressora As Byte) As Integer
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ECFRegistro60AnaliticoBO As ECFRegistro60AnaliticoBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ECFRegistro60AnaliticoBO As ECFRegistro60AnaliticoBO) As Boolean

End Interface
