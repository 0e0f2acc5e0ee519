''' <summary>
''' Contract for EDI capture types, searchable by description or IdTipoCaptura.
''' </summary>
Public Interface ITipoCapturaEDIDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal DsTipoCaptura As String = "",
                        Optional ByVal IdTipoCaptura As Integer = 0) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' _obter, _existe and _obterNoCheckSum take no key argument, so no parameter here
    ''' chooses the row they act on.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef TipoCapturaEDIBO As TipoCapturaEDIBO)
    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef TipoCapturaEDIBO As TipoCapturaEDIBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByVal IdTipoCaptura As Integer)
    Function _existe(ByRef BDados As BancoDeDados) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados) As Integer
End Interface
