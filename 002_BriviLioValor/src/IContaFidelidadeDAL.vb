' Contract for ContaFidelidade records keyed by CdContaFidelidade alone, without CdPessoaUsuaria;
' unlike the ContaDRE contract it has no checksum update or validation members.
Imports System.Data.Common
Public Interface IContaFidelidadeDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' CdVeiculo is the only String filter and defaults to an empty string, while the three Integer
    ''' filters default to 0.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdClienteFidelidade As Integer = 0, Optional ByVal CdContaFidelidade As Integer = 0, Optional ByVal CdVeiculo As String = "", Optional ByVal NoTipoContaFidelidade As Integer = 0) As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, ByRef CdContaFidelidade As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ContaFidelidadeBO As ContaFidelidadeBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ContaFidelidadeBO As ContaFidelidadeBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdContaFidelidade As Integer)

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdContaFidelidade As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdContaFidelidade As Integer) As Integer
End Interface
