' Declares the data-access contract for RecebimentoPeloECFBO records, identified by a five-part
' key in fixed order: CdPessoaUsuaria, DtEmissao, NoCOO, NoImpressora and NoRecebimentoPeloECF.
' The keyed members take that key ByRef, and _consultar takes each part as an optional filter. The
' write subs take the business object. Checksums are kept both per record, through the BO, and per
' table, through the BancoDeDados alone.
Imports System.Data.Common
Imports FirebirdSql.Data.FirebirdClient

Public Interface IRecebimentoPeloECFDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' When omitted, DtEmissao is #12:00:00 AM#, i.e. Date.MinValue, and NoImpressora is 0.
    ''' NoImpressora is a Byte, so it cannot hold values above 255.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdPessoaUsuaria As Integer = 0, _
                        Optional DtEmissao As Date = #12:00:00 AM#, _
                        Optional NoCOO As Integer = 0, _
                        Optional NoImpressora As Byte = 0, _
                        Optional NoRecebimentoPeloECF As Integer = 0) As DbDataReader

    ''' <summary>
    ''' NoCOO and NoRecebimentoPeloECF are both Integer, so passing them in each other's place
    ''' compiles; the same order holds in _excluir, _existe and _obterNoCheckSum.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef CdPessoaUsuaria As Integer, _
                    ByRef DtEmissao As Date, _
                    ByRef NoCOO As Integer, _
                    ByRef NoImpressora As Byte, _
                    ByRef NoRecebimentoPeloECF As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef RecebimentoPeloECFBO As RecebimentoPeloECFBO)

    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef RecebimentoPeloECFBO As RecebimentoPeloECFBO)

    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef CdPessoaUsuaria As Integer, _
                 ByRef DtEmissao As Date, _
                 ByRef NoCOO As Integer, _
                 ByRef NoImpressora As Byte, _
                 ByRef NoRecebimentoPeloECF As Integer)

    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef CdPessoaUsuaria As Integer, _
                     ByRef DtEmissao As Date, _
                     ByRef NoCOO As Integer, _
                     ByRef NoImpressora As Byte, _
                     ByRef NoRecebimentoPeloECF As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef CdPessoaUsuaria As Integer, _
                              ByRef DtEmissao As Date, _
                              ByRef NoCOO As Integer, _
                              ByRef NoImpressora As Byte, _
                              ByRef NoRecebimentoPeloECF As Integer) As Integer

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                        ByRef RecebimentoPeloECFBO As RecebimentoPeloECFBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RecebimentoPeloECFBO As RecebimentoPeloECFBO) As Boolean

End Interface
