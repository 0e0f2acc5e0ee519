''' <summary>
''' Declares the data-access contract for connection records: lookup by IdConexao, queries by many
''' optional criteria or by a portal account name, a device-name lookup, and insert, update, delete,
''' existence and checksum calls. Each member takes a BancoDeDados ByRef as its first argument.
''' Members returning a DbDataReader hand back a forward-only reader that the caller reads in one
''' pass and must dispose.
''' </summary>
Public Interface IConexaoDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Every criterion is optional and defaults to 0 or "", so an implementation cannot tell an
    ''' omitted argument from an explicit 0 or empty string. Callers name only what they need, e.g.
    ''' _consultar(BDados, DsSerie:=serie).
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal IdConexao As Integer = 0,
                        Optional ByVal IdClienteBD As Integer = 0,
                        Optional ByVal IdClienteServicoWeb As Integer = 0,
                        Optional ByVal CdCnpjOucCpf As String = "",
                        Optional ByVal DsSerie As String = "",
                        Optional ByVal DsCPF As String = "",
                        Optional ByVal DsTelefone As String = "",
                        Optional ByVal IdDispositivo As Integer = 0,
                        Optional ByVal IdUsuarioExterno As Integer = 0,
                        Optional ByVal IdModuloSistema As Integer = 0,
                        Optional ByVal IdBD As Integer = 0,
                        Optional ByVal NoTipoConexao As Integer = 0,
                        Optional ByVal NmDispositivo As String = "",
                        Optional ByVal NmFantasiaClienteBD As String = "") As System.Data.Common.DbDataReader
    ''' <summary>
    ''' DsContaPortalCliente has no ByRef, so it is passed ByVal, unlike the ByRef keys of _obter,
    ''' _excluir and _existe.
    ''' </summary>
    Function _obterConexaoPeloContaPortalCliente(ByRef BDados As BancoDeDados, DsContaPortalCliente As String) As System.Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef IdConexao As Integer) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' ConexaoBO is ByRef, so if an implementation assigns a new object to the parameter, the
    ''' caller's variable changes too.
    ''' </summary>
    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef ConexaoBO As ConexaoBO)
    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef ConexaoBO As ConexaoBO)
    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef IdConexao As Integer)
    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef IdConexao As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef IdConexao As Integer) As Integer

    'Criado função para consultar os clientes para as abas do monitoramento de BDs no portal Brivilio
    Function _consultarConexao(ByRef BDados As BancoDeDados,
                                Optional ByVal IdCliente As Integer = 0,
                                Optional ByVal IdDispositivo As Integer = 0,
                                Optional ByVal IdModuloSistema As Integer = 0,
                                Optional ByVal IdConexao As Integer = 0,
                                Optional ByVal NmDispositivo As String = "",
                                Optional ByVal DsSerie As String = "",
                                Optional ByVal DsCPF As String = "",
                                Optional ByVal DsCnpj As String = "") As System.Data.Common.DbDataReader

    ''' <summary>
    ''' Returns the name as a plain String for one ByVal IdDispositivo, so there is no reader left
    ''' for the caller to dispose.
    ''' </summary>
    Function _obterNmDispositivo(ByRef BDados As BancoDeDados, ByVal IdDispositivo As Integer) As String

End Interface
