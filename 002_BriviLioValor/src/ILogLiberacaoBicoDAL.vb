''' <summary>
''' LogLiberacaoBico
''' </summary>
Public Interface ILogLiberacaoBicoDAL

#Region " USUAL "

    ' Baseado na tabela: LogLiberacaoBico 
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LogLiberacaoBicoBO As LogLiberacaoBicoBO) 'CLASSE localTableG
    ''' <summary>
    ''' The row-level checksum update takes a LogLiberacaoBicoBO, but the table-level one needs only
    ''' BDados; each has a _validar counterpart with the same arguments that returns Boolean.
    ''' </summary>
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    ''' <summary>
    ''' The key is CdPessoaUsuaria, then NoLiberacao; both are Integer, so swapping them still
    ''' compiles.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLiberacao As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLiberacao As Integer) As Boolean
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef LogLiberacaoBicoBO As LogLiberacaoBicoBO)
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLiberacao As Integer) As System.Data.Common.DbDataReader
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLiberacao As Integer) As Integer 'CLASSE localTableG
    ''' <summary>
    ''' Both filters default to 0, so with neither set the call carries no filter value at all.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoLiberacao As Integer = 0) As System.Data.Common.DbDataReader
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef LogLiberacaoBicoBO As LogLiberacaoBicoBO)
    ''' <summary>
    ''' Takes the same arguments as _atualizarCheckSumDeRegistroPAF, so a BO passed to one can go
    ''' straight to the other.
    ''' </summary>
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LogLiberacaoBicoBO As LogLiberacaoBicoBO) As Boolean  'CLASSE localTableG
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

#End Region

End Interface
