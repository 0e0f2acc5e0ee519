''' <summary>
''' Declares data access for SaqueConBan records keyed by CdPessoaUsuaria plus NoSaqueConBan. It
''' follows the same pattern as the other DAL interfaces: an optional-argument query, key-based
''' reads and writes, and four PAF checksum members at record and table level. Readers are returned
''' open to the caller.
''' </summary>
Public Interface ISaqueConBanDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' DtSaqueInicial and DtSaqueFinal default to Nothing, meaning DateTime.MinValue.
    ''' CdTipoLanCCBancaria is Byte, so it is limited to 0 to 255.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoLanCCBancaria As Byte = 0, _
                        Optional ByVal DtSaqueInicial As Date = Nothing, Optional ByVal DtSaqueFinal As Date = Nothing, _
                        Optional ByVal NoLancamentoCaixaGeral As Integer = 0, Optional ByVal NoLanCcBancaria As Integer = 0, _
                        Optional ByVal NoSaqueConBan As Integer = 0) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' The key pair is passed ByRef, in the same order as every other single-record member of this
    ''' interface.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoSaqueConBan As Integer) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef SaqueConBanBO As SaqueConBanBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef SaqueConBanBO As SaqueConBanBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoSaqueConBan As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoSaqueConBan As Integer) As Boolean
    ''' <summary>
    ''' Returns an Integer checksum for the keyed record.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoSaqueConBan As Integer) As Integer

    ''' <summary>
    ''' Takes the full business object ByRef, so its fields must be filled in before the call.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef SaqueConBanBO As SaqueConBanBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    ''' <summary>
    ''' Takes no key and returns one Boolean for the whole table.
    ''' </summary>
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    ''' <summary>
    ''' The per-record counterpart of _validarCheckSumDeTabelaPAF.
    ''' </summary>
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
     ByRef SaqueConBanBO As SaqueConBanBO) As Boolean
End Interface
