''' <summary>
''' MFDAliquotas
''' </summary>
Public Interface IMFDAliquotasDAL

#Region " USUAL "

    ' Baseado na tabela: MFDAliquotas 
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef IDCodAliquota As Integer)
    ''' <summary>
    ''' IDCodAliquota is the only key. The _excluir overload with no key, further down, targets
    ''' every row, so leaving out the argument switches overloads with no compile error.
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados, ByRef IDCodAliquota As Integer) As Boolean
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef MFDAliquotasBO As MFDAliquotasBO)
    Function _obter(ByRef BDados As BancoDeDados, ByRef IDCodAliquota As Integer) As System.Data.Common.DbDataReader
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IDCodAliquota As Integer) As Integer 'CLASSE localTableG
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal IDCodAliquota As Integer = 0) As System.Data.Common.DbDataReader
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Takes the whole MFDAliquotasBO.
    ''' </summary>
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef MFDAliquotasBO As MFDAliquotasBO)

#End Region

#Region " COMPLEMENTAR "
    ''' <summary>
    ''' Exclui todas as aliquotas da tabela para realizar o ETL sem duplicação
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados)
#End Region

End Interface
