' Declares the data-access contract for RecebimentoFiscalNotaSaidaBO records, keyed by four values
' in a fixed order: CdPessoaUsuaria, CdTipoNF, NoNota and NoRecebimentoFiscal. The keyed members
' take them ByRef, and _consultar takes them as optional filters defaulting to 0. The write subs
' take the business object instead of loose keys.
Imports System.Data.Common
Imports FirebirdSql.Data.FirebirdClient

Public Interface IRecebimentoFiscalNotaSaidaDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' CdTipoNF is a Byte, so it only holds 0 to 255; an Integer argument outside that range cannot
    ''' be converted into it.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdPessoaUsuaria As Integer = 0, _
                        Optional CdTipoNF As Byte = 0, _
                        Optional NoNota As Integer = 0, _
                        Optional NoRecebimentoFiscal As Integer = 0) As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef CdPessoaUsuaria As Integer, _
                    ByRef CdTipoNF As Byte, _
                    ByRef NoNota As Integer, _
                    ByRef NoRecebimentoFiscal As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef RecebimentoFiscalNotaSaidaBO As RecebimentoFiscalNotaSaidaBO)

    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef RecebimentoFiscalNotaSaidaBO As RecebimentoFiscalNotaSaidaBO)

    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef CdPessoaUsuaria As Integer, _
                 ByRef CdTipoNF As Byte, _
                 ByRef NoNota As Integer, _
                 ByRef NoRecebimentoFiscal As Integer)

    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef CdPessoaUsuaria As Integer, _
                     ByRef CdTipoNF As Byte, _
                     ByRef NoNota As Integer, _
                     ByRef NoRecebimentoFiscal As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef CdPessoaUsuaria As Integer, _
                              ByRef CdTipoNF As Byte, _
                              ByRef NoNota As Integer, _
                              ByRef NoRecebimentoFiscal As Integer) As Integer

End Interface
