''' <summary>
''' MFD_CuponsFiscais
''' </summary>
Public Interface IMFDCuponsFiscaisDAL

#Region " USUAL "

    ''' <summary>
    ''' Keyed members take the single Integer contCOO ByRef, and _consultar defaults it to 0.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef contCOO As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef contCOO As Integer) As Boolean
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef MFDCuponsFiscaisBO As MFDCuponsFiscaisBO)
    Function _obter(ByRef BDados As BancoDeDados, ByRef contCOO As Integer) As System.Data.Common.DbDataReader
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef contCOO As Integer) As Integer 'CLASSE localTableG
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal contCOO As Integer = 0) As System.Data.Common.DbDataReader
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef MFDCuponsFiscaisBO As MFDCuponsFiscaisBO)

#End Region

#Region " COMPLEMENTAR "

    ''' <summary>
    ''' Overloads the keyed _excluir with BDados alone, so leaving out contCOO compiles and selects
    ''' this one.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados)
    ''' <summary>
    ''' Takes only BDados, so any filtering of the returned reader is fixed in the implementation.
    ''' </summary>
    Function _consultarRecebimento(ByRef BDados As BancoDeDados) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' Takes its identifying values ByVal, unlike the ByRef keys above, and none of them is
    ''' contCOO.
    ''' </summary>
    Sub _totalizarCupomFiscal(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoImpressora As Integer, ByVal NoCupomFiscal As Integer, ByVal DtEmissao As Date)

#End Region

End Interface
