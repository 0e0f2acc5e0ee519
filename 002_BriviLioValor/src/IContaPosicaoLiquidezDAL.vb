Imports System.Data.Common
''' <summary>
''' Contract for ContaPosicaoLiquidez records keyed by CdContaPosicaoLiquidez with CdPessoaUsuaria.
''' Its members and signatures mirror the ContaDRE contract, with ContaPosicaoLiquidezBO in place of
''' ContaDREBO.
''' </summary>
Public Interface IContaPosicaoLiquidezDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdContaPosicaoLiquidez As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As DbDataReader

    ''' <summary>
    ''' The key arguments are ByRef. A literal or expression passed here is copied into a temporary,
    ''' so any change the implementation makes to it is lost, whereas a variable passed here can be
    ''' overwritten.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdContaPosicaoLiquidez As Integer, ByRef CdPessoaUsuaria As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ContaPosicaoLiquidezBO As ContaPosicaoLiquidezBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ContaPosicaoLiquidezBO As ContaPosicaoLiquidezBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdContaPosicaoLiquidez As Integer, ByRef CdPessoaUsuaria As Integer)

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdContaPosicaoLiquidez As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdContaPosicaoLiquidez As Integer, ByRef CdPessoaUsuaria As Integer) As Integer

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ContaPosicaoLiquidezBO As ContaPosicaoLiquidezBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ContaPosicaoLiquidezBO As ContaPosicaoLiquidezBO) As Boolean

End Interface
