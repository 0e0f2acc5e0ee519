' Declares the data-access contract for RecebimentoNotaSaidaBO records, keyed by CdPessoaUsuaria,
' CdTipoNF (a Byte, 0 to 255), NoNota and NoRecebimento in that order. The keyed members take
' those four ByRef, and _consultar takes them as optional filters defaulting to 0. The write subs
' take the business object.
Imports System.Data.Common
Imports FirebirdSql.Data.FirebirdClient

Public Interface IRecebimentoNotaSaidaDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdPessoaUsuaria As Integer = 0, _
                        Optional CdTipoNF As Byte = 0, _
                        Optional NoNota As Integer = 0, _
                        Optional NoRecebimento As Integer = 0) As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef CdPessoaUsuaria As Integer, _
                    ByRef CdTipoNF As Byte, _
                    ByRef NoNota As Integer, _
                    ByRef NoRecebimento As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef RecebimentoNotaSaidaBO As RecebimentoNotaSaidaBO)

    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef RecebimentoNotaSaidaBO As RecebimentoNotaSaidaBO)

    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef CdPessoaUsuaria As Integer, _
                 ByRef CdTipoNF As Byte, _
                 ByRef NoNota As Integer, _
                  ByRef NoRecebimento As Integer)

    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef CdPessoaUsuaria As Integer, _
                     ByRef CdTipoNF As Byte, _
                     ByRef NoNota As Integer, _
                     ByRef NoRecebimento As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef CdPessoaUsuaria As Integer, _
                              ByRef CdTipoNF As Byte, _
                              ByRef NoNota As Integer, _
                              ByRef NoRecebimento As Integer) As Integer

    ''' <summary>
    ''' Unlike _excluir, it takes no NoRecebimento and passes its keys ByVal, so its arguments name
    ''' a CdTipoNF and NoNota without picking out one NoRecebimento. CdTipoNF is still a Byte here.
    ''' </summary>
    Sub _excluirRecebimentoNotaSaida(ByRef BDados As BancoDeDados, _
                                     ByVal CdPessoaUsuaria As Integer, _
                                     ByVal CdTipoNF As Byte, _
                                     ByVal NoNota As Integer)

End Interface
