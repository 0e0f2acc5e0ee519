''' <summary>
''' Declares data access for SangriaNaoRegistrada records keyed by CdPessoaUsuaria plus
''' NoSangriaNaoRegistrada. The standard members and PAF checksum routines take a business object.
''' Two added routines insert and change a record from separate field values, so those callers need
''' not build a SangriaNaoRegistradaBO.
''' </summary>
Public Interface ISangriaNaoRegistradaDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Filters are optional, with 0 for numbers and DateTime.MinValue for the DtEmissaoInicial and
    ''' DtEmissaoFinal bounds. CdTipoRecebimento is Byte here, but Integer in the field-based insert
    ''' and alter routines.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional ByVal CdCaixa As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, _
                        Optional ByVal CdTipoRecebimento As Byte = 0, Optional ByVal CdTipoSangria As Integer = 0, _
                        Optional ByVal DtEmissaoInicial As Date = Nothing, Optional ByVal DtEmissaoFinal As Date = Nothing, _
                        Optional ByVal NoColetaDeSangria As Integer = 0, Optional ByVal NoIdentificacao As Integer = 0, _
                        Optional ByVal NoLancamentoCaixaGeral As Integer = 0, Optional ByVal NoSangriaNaoRegistrada As Integer = 0) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' The key pair is passed ByRef, in the same order used by _excluir, _existe and
    ''' _obterNoCheckSum.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoSangriaNaoRegistrada As Integer) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef SangriaNaoRegistradaBO As SangriaNaoRegistradaBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef SangriaNaoRegistradaBO As SangriaNaoRegistradaBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoSangriaNaoRegistrada As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoSangriaNaoRegistrada As Integer) As Boolean
    ''' <summary>
    ''' Returns the stored checksum as an Integer for the record with the given key.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoSangriaNaoRegistrada As Integer) As Integer

    ''' <summary>
    ''' Takes the business object ByRef, so its fields must be set before the call.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef SangriaNaoRegistradaBO As SangriaNaoRegistradaBO)
    ''' <summary>
    ''' Works on the whole table, taking no key or business object.
    ''' </summary>
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    ''' <summary>
    ''' Returns one Boolean for the whole table instead of a per-record result.
    ''' </summary>
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    ''' <summary>
    ''' The per-record counterpart of the table-level validation.
    ''' </summary>
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
     ByRef SangriaNaoRegistradaBO As SangriaNaoRegistradaBO) As Boolean
    'Rotinas de Inclusao == inicio =====================================================================
    Sub _incluirSangriaNaoRegistrada(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoColetaDeSangria As Integer, ByVal DtEmissao As Date, ByVal CdTipoSangria As Integer, ByVal CdTipoRecebimento As Integer, ByVal CdCaixa As Integer, ByVal VlSangria As Decimal, ByVal NoIdentificacao As Integer)
    ''' <summary>
    ''' Addresses the record by CdPessoaUsuaria plus NoSangriaNaoRegistrada and, unlike the insert
    ''' routine, takes no NoColetaDeSangria or CdTipoSangria, so those two fields cannot be passed
    ''' through this call.
    ''' </summary>
    Sub _alterarSangriaNaoRegistrada(ByRef BDados As BancoDeDados, _
                                     ByVal CdPessoaUsuaria As Integer, _
                                     ByVal NoSangriaNaoRegistrada As Integer, _
                                     ByVal DtEmissao As Date, _
                                     ByVal CdTipoRecebimento As Integer, _
                                     ByVal CdCaixa As Integer, _
                                     ByVal VlSangria As Decimal, _
                                     ByVal NoIdentificacao As Integer)

End Interface
