Imports System.Data.Common
''' <summary>
''' Contract for DepositoCCBancaria records keyed by CdDepositoCCBancaria with CdPessoaUsuaria. It
''' has the same lookup, write and checksum members as the ContaDRE contract.
''' </summary>
Public Interface IDepositoCCBancariaDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' All nine filters are optional. The Integers default to 0, the two DtLanPrevisto bounds
    ''' default to Nothing (DateTime.MinValue), and VlCheque and VlDinheiro default to 0D, a Decimal
    ''' literal, so those defaults need no conversion to Decimal.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdDepositoCCBancaria As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtLanPrevistoInicial As Date = Nothing, Optional ByVal DtLanPrevistoFinal As Date = Nothing, Optional ByVal NoLancamentoCaixaGeral As Integer = 0, Optional ByVal NoLanCcBancaria As Integer = 0, Optional ByVal CdConta As Integer = 0, Optional ByVal VlCheque As Decimal = 0D, Optional ByVal VlDinheiro As Decimal = 0D) As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, ByRef CdDepositoCCBancaria As Integer, ByRef CdPessoaUsuaria As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef DepositoCCBancariaBO As DepositoCCBancariaBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef DepositoCCBancariaBO As DepositoCCBancariaBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdDepositoCCBancaria As Integer, ByRef CdPessoaUsuaria As Integer)

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdDepositoCCBancaria As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdDepositoCCBancaria As Integer, ByRef CdPessoaUsuaria As Integer) As Integer

    ''' <summary>
    ''' The record-level checksum members take the whole DepositoCCBancariaBO, not the key pair used
    ''' by _obter and _existe.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef DepositoCCBancariaBO As DepositoCCBancariaBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef DepositoCCBancariaBO As DepositoCCBancariaBO) As Boolean

End Interface
