''' <summary>
''' MFDLeiturasX_ReducoesZ
''' </summary>
Public Interface IMFDLeiturasX_ReducoesZDAL

#Region " USUAL "

    ' Baseado na tabela: MFDLeiturasX_ReducoesZ 
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef contCOO As Integer)
    ''' <summary>
    ''' Keyed members take the single Integer contCOO ByRef; _consultar defaults it to 0, so 0 and
    ''' an omitted filter match.
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados, ByRef contCOO As Integer) As Boolean
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef MFDLeiturasX_ReducoesZBO As MFDLeiturasX_ReducoesZBO)
    Function _obter(ByRef BDados As BancoDeDados, ByRef contCOO As Integer) As System.Data.Common.DbDataReader
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef contCOO As Integer) As Integer 'CLASSE localTableG
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal contCOO As Integer = 0) As System.Data.Common.DbDataReader
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef MFDLeiturasX_ReducoesZBO As MFDLeiturasX_ReducoesZBO)

#End Region

#Region " COMPLEMENTAR "

    ''' <summary>
    ''' Overloads the keyed _excluir with BDados alone, so a call that drops contCOO compiles and
    ''' lands here rather than failing.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados)

#End Region

End Interface
