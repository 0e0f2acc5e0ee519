''' <summary>
''' Contract for client users, keyed by IdUsuarioCliente.
''' </summary>
Public Interface IUsuarioClienteDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' The only filter is IdUsuarioCliente, which arrives as 0 when omitted.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal IdUsuarioCliente As Integer = 0) As System.Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef IdUsuarioCliente As Integer) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' The business object is passed ByRef, so an implementation may replace the caller's
    ''' reference, not just change its properties.
    ''' </summary>
    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef UsuarioClienteBO As UsuarioClienteBO)
    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef UsuarioClienteBO As UsuarioClienteBO)
    ''' <summary>
    ''' Takes only the key, whereas _incluir and _alterar take the whole UsuarioClienteBO.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef IdUsuarioCliente As Integer)
    ''' <summary>
    ''' Returns only a Boolean for the key, so callers can test for a record without opening a
    ''' reader as _obter does.
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef IdUsuarioCliente As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef IdUsuarioCliente As Integer) As Integer
End Interface
