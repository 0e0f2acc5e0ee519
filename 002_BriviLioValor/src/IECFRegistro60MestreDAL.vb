''' <summary>
''' Declares persistence and checksum operations for rows keyed by CdPessoaUsuaria, DtMovimento and
''' NoImpressora. IECFRegistro60AnaliticoDAL extends this same triple with DsTipoRegistro.
''' </summary>
Public Interface IECFRegistro60MestreDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Every filter is optional. DtMovimento defaults to #12:00:00 AM#, equal to Date.MinValue, and
    ''' NoImpressora to 0, the lowest Byte.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal DtMovimento As Date = #12:00:00 AM#, Optional ByVal NoImpressora As Byte = 0) As Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As Date, ByRef NoImpressora As Byte) As Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ECFRegistro60MestreBO As ECFRegistro60MestreBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ECFRegistro60MestreBO As ECFRegistro60MestreBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As Date, ByRef NoImpressora As Byte)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef DtMovimento As Date, ByRef NoImpressora As Byte) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As Date, ByRef NoImpressora As Byte) As Integer
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ECFRegistro60MestreBO As ECFRegistro60MestreBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    ''' <summary>
    ''' Validates one ECFRegistro60MestreBO. The table-wide check above takes no record and returns
    ''' a single Boolean for all of them.
    ''' </summary>
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ECFRegistro60MestreBO As ECFRegistro60MestreBO) As Boolean

End Interface
