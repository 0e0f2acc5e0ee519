''' <summary>
''' Declares data access for BrindeFidelidade records keyed by CdBrindeFidelidade alone, with no
''' user code in any signature, offering CRUD, existence and NoCheckSum lookup.
''' </summary>
Public Interface IBrindeFidelidadeDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' IcDisponivelParaResgate defaults to -1 and omits ByVal, which Visual Basic treats as ByVal.
    ''' This leaves 0 and 1 as distinct explicit choices.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdBrindeFidelidade As Integer = Nothing, Optional ByVal NmBrinde As String = "", Optional ByVal NoTipoBrindeFidelidade As Integer = Nothing, Optional IcDisponivelParaResgate As Integer = -1) As Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdBrindeFidelidade As Integer) As Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef BrindeFidelidadeBO As BrindeFidelidadeBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef BrindeFidelidadeBO As BrindeFidelidadeBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdBrindeFidelidade As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdBrindeFidelidade As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdBrindeFidelidade As Integer) As Int32
End Interface
