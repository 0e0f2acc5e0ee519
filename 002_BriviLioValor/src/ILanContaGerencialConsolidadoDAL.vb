''' <summary>
''' Interface de acesso a dados do objeto LanContaGerencialConsolidado.
''' </summary>
Public Interface ILanContaGerencialConsolidadoDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' All five Optional filters default to 0, so a caller who explicitly passes NoAno = 0 or NoMes
    ''' = 0 gets the same call as one who leaves them out.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal CdCentroDeResultado As Integer = 0,
                        Optional ByVal CdContaGerencial As Integer = 0,
                        Optional ByVal CdPessoaUsuaria As Integer = 0,
                        Optional ByVal NoAno As Integer = 0,
                        Optional ByVal NoMes As Integer = 0) As Common.DbDataReader

    ''' <summary>
    ''' A record is addressed by five Integers in the order CdCentroDeResultado, CdContaGerencial,
    ''' CdPessoaUsuaria, NoAno, NoMes. _excluir, _existe and _obterNoCheckSum repeat that order.
    ''' Swapping two values at a call site still compiles, but it targets a different key; for
    ''' example, putting NoMes = 3 in the NoAno slot asks for year 3.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef CdCentroDeResultado As Integer,
                    ByRef CdContaGerencial As Integer,
                    ByRef CdPessoaUsuaria As Integer,
                    ByRef NoAno As Integer,
                    ByRef NoMes As Integer) As Common.DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef LanContaGerencialConsolidadoBO As LanContaGerencialConsolidadoBO)

    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef LanContaGerencialConsolidadoBO As LanContaGerencialConsolidadoBO)

    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef CdCentroDeResultado As Integer,
                 ByRef CdContaGerencial As Integer,
                 ByRef CdPessoaUsuaria As Integer,
                 ByRef NoAno As Integer,
                 ByRef NoMes As Integer)

    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef CdCentroDeResultado As Integer,
                     ByRef CdContaGerencial As Integer,
                     ByRef CdPessoaUsuaria As Integer,
                     ByRef NoAno As Integer,
                     ByRef NoMes As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef CdCentroDeResultado As Integer,
                              ByRef CdContaGerencial As Integer,
                              ByRef CdPessoaUsuaria As Integer,
                              ByRef NoAno As Integer,
                              ByRef NoMes As Integer) As Integer

    ''' <summary>
    ''' The record checksum members receive the whole LanContaGerencialConsolidadoBO, while the
    ''' table members need only BDados.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                        ByRef LanContaGerencialConsolidadoBO As LanContaGerencialConsolidadoBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                           ByRef LanContaGerencialConsolidadoBO As LanContaGerencialConsolidadoBO) As Boolean

End Interface
