''' <summary>
''' Declares data access for Boleto records, each identified by CdContaAReceber together with
''' CdPessoaUsuaria in _obter, _excluir, _existe and _obterNoCheckSum. The record object travels
''' whole through _incluir and _alterar.
''' </summary>
Public Interface IBoletoDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' The date pairs default to Nothing, which for DateTime is DateTime.MinValue. IcAceite,
    ''' NoSituacao and NoAndamentoBoleto default to -1, so 0 stays usable as a filter value.
    ''' NoCarteiraBoleto, NoSituacao and NoAndamentoBoleto omit ByVal, which Visual Basic treats as
    ''' ByVal.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAgencia As Int32 = Nothing, Optional ByVal CdBanco As Int32 = Nothing, Optional ByVal CdConta As Int32 = Nothing, Optional ByVal CdContaAReceber As Int32 = Nothing, Optional ByVal CdPessoaUsuaria As Int32 = Nothing, Optional ByVal IcAceite As Int32 = -1, Optional ByVal DsCarteira As String = "", Optional ByVal DsDocumento As String = "", Optional ByVal DsNossoNumero As String = "", Optional ByVal DtEmissaoInicial As DateTime = Nothing, Optional ByVal DtEmissaoFinal As DateTime = Nothing, Optional ByVal DtGeracaoRemessaInicial As DateTime = Nothing, Optional ByVal DtGeracaoRemessaFinal As DateTime = Nothing, Optional NoCarteiraBoleto As Integer = Nothing, Optional NoSituacao As Integer = -1, Optional NoAndamentoBoleto As Integer = -1, Optional ByVal NmPessoa As String = "") As Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdContaAReceber As Int32, ByRef CdPessoaUsuaria As Int32) As Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef BoletoBO As BoletoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef BoletoBO As BoletoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdContaAReceber As Int32, ByRef CdPessoaUsuaria As Int32)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdContaAReceber As Int32, ByRef CdPessoaUsuaria As Int32) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdContaAReceber As Int32, ByRef CdPessoaUsuaria As Int32) As Int32
End Interface
