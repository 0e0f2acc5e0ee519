' Declares data access for LogDocumentoEmitidoECF rows, keyed by CdPessoaUsuaria, DtEmissao, NoCOO
' and NoImpressora: existence check, keyed read and checksum number, insert and update from a BO,
' delete, filtered query, identifier lookup, and PAF checksum upkeep. Row-level checksum members
' take the whole LogDocumentoEmitidoECFBO, while table-level ones need only BDados.
Imports System.Runtime.InteropServices

''' <summary>
''' LogDocumentoEmitidoECF
''' </summary>
Public Interface ILogDocumentoEmitidoECFDAL

#Region " USUAL "

    ' Baseado na tabela: LogDocumentoEmitidoECF 
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LogDocumentoEmitidoECFBO As LogDocumentoEmitidoECFBO) 'CLASSE localTableG
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    ''' <summary>
    ''' NoImpressora is a Byte, the only key part that is neither Integer nor Date, so only values
    ''' from 0 to 255 fit.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCOO As Integer, ByRef NoImpressora As Byte)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCOO As Integer, ByRef NoImpressora As Byte) As Boolean
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef LogDocumentoEmitidoECFBO As LogDocumentoEmitidoECFBO)
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCOO As Integer, ByRef NoImpressora As Byte) As System.Data.Common.DbDataReader
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCOO As Integer, ByRef NoImpressora As Byte) As Integer 'CLASSE localTableG
    ''' <summary>
    ''' NoImpressora defaults to 0 like the Integer filters, so printer 0 can't be told apart from
    ''' no printer filter.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtEmissao As Date = Nothing, Optional ByVal NoCOO As Integer = 0, Optional ByVal NoImpressora As Byte = 0) As System.Data.Common.DbDataReader
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef LogDocumentoEmitidoECFBO As LogDocumentoEmitidoECFBO)
    ''' <summary>
    ''' Takes the same arguments as _atualizarCheckSumDeRegistroPAF and returns Boolean; the
    ''' table-level pair likewise shares its single BDados argument.
    ''' </summary>
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LogDocumentoEmitidoECFBO As LogDocumentoEmitidoECFBO) As Boolean  'CLASSE localTableG
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

#End Region

End Interface
