' Declares data access for AjusteEDIBO records, obtained from FabricaDeDados.FabricarAjusteEDIDAL.
' A record is addressed by six integers listed in the same order in _obter, _excluir, _existe and
' _obterNoCheckSum, and optionally in _consultar: IdAdministradoraCartao, IdAjusteEDI,
' IdArquivoEDI, IdResumoDeVenda, IdTipoAjusteEDI, NoEstabelecimento.
Imports System.Data.Common

Public Interface IAjusteEDIDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Every filter is an Integer defaulting to 0, so an omitted filter and an explicit 0 cannot be
    ''' told apart. Because all six share one type, swapped positional arguments compile without
    ''' error; named arguments avoid that.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional ByVal IdAdministradoraCartao As Integer = Nothing, _
                        Optional ByVal IdAjusteEDI As Integer = Nothing, _
                        Optional ByVal IdArquivoEDI As Integer = Nothing, _
                        Optional ByVal IdResumoDeVenda As Integer = Nothing, _
                        Optional ByVal IdTipoAjusteEDI As Integer = Nothing, _
                        Optional ByVal NoEstabelecimento As Integer = Nothing) As DbDataReader

    ''' <summary>
    ''' The key arguments are ByRef, so an implementation may write back into the caller's
    ''' variables. Literals and expressions are passed through temporaries, so any such change to
    ''' them is lost.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, _
                   ByRef IdAdministradoraCartao As Integer, _
                   ByRef IdAjusteEDI As Integer, _
                   ByRef IdArquivoEDI As Integer, _
                   ByRef IdResumoDeVenda As Integer, _
                   ByRef IdTipoAjusteEDI As Integer, _
                   ByRef NoEstabelecimento As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef AjusteEDIBO As AjusteEDIBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef AjusteEDIBO As AjusteEDIBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdAdministradoraCartao As Integer, _
                    ByRef IdAjusteEDI As Integer, _
                    ByRef IdArquivoEDI As Integer, _
                    ByRef IdResumoDeVenda As Integer, _
                    ByRef IdTipoAjusteEDI As Integer, _
                    ByRef NoEstabelecimento As Integer)

    Function _existe(ByRef BDados As BancoDeDados, _
                     ByRef IdAdministradoraCartao As Integer, _
                     ByRef IdAjusteEDI As Integer, _
                     ByRef IdArquivoEDI As Integer, _
                     ByRef IdResumoDeVenda As Integer, _
                     ByRef IdTipoAjusteEDI As Integer, _
                     ByRef NoEstabelecimento As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                              ByRef IdAdministradoraCartao As Integer, _
                              ByRef IdAjusteEDI As Integer, _
                              ByRef IdArquivoEDI As Integer, _
                              ByRef IdResumoDeVenda As Integer, _
                              ByRef IdTipoAjusteEDI As Integer, _
                              ByRef NoEstabelecimento As Integer) As Integer

End Interface
