''' <summary>
''' MFDIdentidadeECF
''' </summary>
Public Interface IMFDIdentidadeECFDAL

#Region " USUAL "

    ' Baseado na tabela: MFDIdentidadeECF 
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef IDNumSerie As String)
    ''' <summary>
    ''' The key is the String IDNumSerie. _existeECF below takes the same argument.
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados, ByRef IDNumSerie As String) As Boolean
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef MFDIdentidadeECFBO As MFDIdentidadeECFBO)
    Function _obter(ByRef BDados As BancoDeDados, ByRef IDNumSerie As String) As System.Data.Common.DbDataReader
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IDNumSerie As String) As Integer 'CLASSE localTableG
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal IDNumSerie As String = "") As System.Data.Common.DbDataReader
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Takes the whole MFDIdentidadeECFBO.
    ''' </summary>
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef MFDIdentidadeECFBO As MFDIdentidadeECFBO)

#End Region

#Region " COMPLEMENTAR "

    ' verifica se o ecf ja esta nessa tabela
    Function _existeECF(ByRef BDados As BancoDeDados, ByRef IDNumSerie As String) As Boolean

    ' Exclui todas as impressoras da tabela para realizar o ETL sem duplicação
    Sub _excluir(ByRef BDados As BancoDeDados)

#End Region

End Interface
