''' <summary>
''' MFDContribuintesPorLeitMF
''' </summary>
Public Interface IMFDContribuintesPorLeitMFDAL

#Region " USUAL "

    ' Baseado na tabela: MFDContribuintesPorLeitMF 
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CNPJ As String)
    ''' <summary>
    ''' Keyed members take the single string CNPJ ByRef; _consultar defaults it to an empty string,
    ''' so an empty CNPJ and an omitted filter look the same.
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados, ByRef CNPJ As String) As Boolean
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef MFDContribuintesPorLeitMFBO As MFDContribuintesPorLeitMFBO)
    Function _obter(ByRef BDados As BancoDeDados, ByRef CNPJ As String) As System.Data.Common.DbDataReader
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CNPJ As String) As Integer 'CLASSE localTableG
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CNPJ As String = "") As System.Data.Common.DbDataReader
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef MFDContribuintesPorLeitMFBO As MFDContribuintesPorLeitMFBO)

#End Region

#Region " COMPLEMENTAR "
    ''' <summary>
    ''' This overload takes no key, so calling _excluir with BDados alone binds here rather than to
    ''' the keyed delete, and dropping the CNPJ argument by mistake still compiles.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados)
#End Region

End Interface
