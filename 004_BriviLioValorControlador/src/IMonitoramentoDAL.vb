''' <summary>
''' Declares data access for monitoring rows, addressed by IdCliente in lookup, delete, existence
''' and checksum. It also has a query with an added NoServico, a call taking a DtBackupCliente, and
''' a sync query; readers returned must be disposed by the caller.
''' </summary>
Public Interface IMonitoramentoDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' IdCliente is required here, not optional. This overload and the three-argument one with
    ''' NoServico are told apart by argument count.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados,
                        ByVal IdCliente As Integer) As System.Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef IdCliente As Integer) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef MonitoramentoBO As MonitoramentoBO)
    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef MonitoramentoBO As MonitoramentoBO)
    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef IdCliente As Integer)
    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef IdCliente As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef IdCliente As Integer) As Integer

    Function _consultar(ByRef BDados As BancoDeDados,
                        IdCliente As Integer,
                        NoServico As Integer) As System.Data.Common.DbDataReader

    ''' <summary>
    ''' IdCliente and DtBackupCliente are ByVal, so the caller's values never change.
    ''' </summary>
    Sub _alterarDtBackupNuvemNaoConfirmado(ByRef BDados As BancoDeDados,
                                           IdCliente As Integer,
                                           DtBackupCliente As DateTime)
    ''' <summary>
    ''' Returns a DbDataReader for one IdCliente; read it once and dispose it.
    ''' </summary>
    Function _monitoramentoSincronizacao(ByRef BDados As BancoDeDados,
                                         IdCliente As Integer) As Data.Common.DbDataReader

End Interface
