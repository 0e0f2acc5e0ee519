''' <summary>
''' MFDItensPorCupom
''' </summary>
Public Interface IMFDItensPorCupomDAL

#Region " USUAL "

    ' Baseado na tabela: MFDItensPorCupom 
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef Ordem As Integer, ByRef contCOOCupom As Integer)
    ''' <summary>
    ''' The key is Ordem, then contCOOCupom, while _consultar orders its filters CodigoItem,
    ''' contCOOCupom, Ordem, so positional arguments don't carry over between them.
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados, ByRef Ordem As Integer, ByRef contCOOCupom As Integer) As Boolean
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef MFDItensPorCupomBO As MFDItensPorCupomBO)
    Function _obter(ByRef BDados As BancoDeDados, ByRef Ordem As Integer, ByRef contCOOCupom As Integer) As System.Data.Common.DbDataReader
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef Ordem As Integer, ByRef contCOOCupom As Integer) As Integer 'CLASSE localTableG
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CodigoItem As Integer = 0, Optional ByVal contCOOCupom As Integer = 0, Optional ByVal Ordem As Integer = 0) As System.Data.Common.DbDataReader
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef MFDItensPorCupomBO As MFDItensPorCupomBO)

#End Region

#Region " COMPLEMENTAR "
	''' <summary>
	''' A call _consultar(BDados, x) with one Integer binds to this overload, since Visual Basic
	''' prefers the candidate that needs no optional defaults; to filter by CodigoItem alone, name
	''' it, as in CodigoItem:=x.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, ByVal CdTipoImportacaoVendaECF As Integer) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' As with the other keyed tables, _excluir with BDados alone binds to this overload.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados)
#End Region

End Interface
