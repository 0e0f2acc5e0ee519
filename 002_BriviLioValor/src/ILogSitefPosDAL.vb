' Declares data access for LogSitefPos rows keyed by CdPessoaUsuaria and NoLogSitefPos, plus a
' second group that reads, checks, inserts, updates and deletes POS SiTef transactions keyed by
' CdPessoaUsuaria and DsIdentificacao. The transaction members take loose values instead of a BO,
' and include and update share one parameter list, so the same argument set can go to either.
Imports BriviLio.Valor.Comum

''' <summary>
''' LogSitefPos
''' </summary>
Public Interface ILogSitefPosDAL

#Region " USUAL "

    ' Baseado na tabela: LogSitefPos 
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLogSitefPos As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLogSitefPos As Integer) As Boolean
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef LogSitefPosBO As LogSitefPosBO)
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLogSitefPos As Integer) As System.Data.Common.DbDataReader
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLogSitefPos As Integer) As Integer 'CLASSE localTableG
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoLogSitefPos As Integer = 0) As System.Data.Common.DbDataReader
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef LogSitefPosBO As LogSitefPosBO)

#End Region

#Region " TRANSACOES POS "

    ''' <summary>
    ''' Unlike the rest of the interface, every parameter here is a ByVal Object, so any value
    ''' compiles at the call site and typing is left to the implementation.
    ''' </summary>
    Function _existeTransacaoPosSitef(BDados As Object, CdPessoaUsuaria As Object, DsIdentificacao As Object) As Boolean
    Function _obterTransacaoPosSitef(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DsIdentificacao As String) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' Only CdPessoaUsuaria, DsIdentificacao and NoAndamento are required; each optional value
    ''' defaults to 0 or an empty string, so those values can't be told apart from omission.
    ''' </summary>
    Sub _incluirTransacaoPosSitef(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DsIdentificacao As String, NoAndamento As Integer, Optional ByVal CdAbastecimento As Integer = 0, Optional ByVal CdCaixa As Integer = 0, Optional ByVal CdFuncionario As Integer = 0, Optional ByVal CdTipoRecebimento As Integer = 0, Optional ByVal NmTipoRecebimento As String = "", Optional ByVal TERMINAL As String = "", Optional ByVal NUMEROSERIE As String = "", Optional ByVal VERSAOAPL As String = "", Optional ByVal MODALIDADEAPL As String = "", Optional ByVal NoTransacaoTEF As Integer = 0, Optional ByVal CdResgateFidelidadeAdministradora As Integer = 0)
    Sub _updateTransacaoPosSitef(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DsIdentificacao As String, NoAndamento As Integer, Optional ByVal CdAbastecimento As Integer = 0, Optional ByVal CdCaixa As Integer = 0, Optional ByVal CdFuncionario As Integer = 0, Optional ByVal CdTipoRecebimento As Integer = 0, Optional ByVal NmTipoRecebimento As String = "", Optional ByVal TERMINAL As String = "", Optional ByVal NUMEROSERIE As String = "", Optional ByVal VERSAOAPL As String = "", Optional ByVal MODALIDADEAPL As String = "", Optional ByVal NoTransacaoTEF As Integer = 0, Optional ByVal CdResgateFidelidadeAdministradora As Integer = 0)
    ''' <summary>
    ''' Takes the same CdPessoaUsuaria and DsIdentificacao pair as _obterTransacaoPosSitef, not the
    ''' NoLogSitefPos key of the first group.
    ''' </summary>
    Sub _excluirTransacaoPosSitef(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DsIdentificacao As String)

#End Region

End Interface
