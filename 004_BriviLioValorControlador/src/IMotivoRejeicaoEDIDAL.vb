''' <summary>
''' Declares data access for EDI rejection reasons: a query by optional text or id, plus lookup,
''' insert, update, delete, existence and checksum calls.
''' </summary>
Public Interface IMotivoRejeicaoEDIDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal DsMotivoRejeicao As String = "",
                        Optional ByVal IdMotivoRejeicao As Integer = 0) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' _obter, _excluir, _existe and _obterNoCheckSum take only BDados, so none of them is given a
    ''' row to act on.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef MotivoRejeicaoEDIBO As MotivoRejeicaoEDIBO)
    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef MotivoRejeicaoEDIBO As MotivoRejeicaoEDIBO)
    Sub _excluir(ByRef BDados As BancoDeDados)
    Function _existe(ByRef BDados As BancoDeDados) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados) As Integer
End Interface
