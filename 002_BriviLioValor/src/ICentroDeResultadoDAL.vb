''' <summary>
''' Declares data access for result centre records keyed by CdCentroDeResultado and CdPessoaUsuaria,
''' with lookup, filtered query, insert, update, delete, existence and checksum members. It also
''' carries the PAF checksum group: the record-level members receive a CentroDeResultadoBO, and the
''' table-level members receive only the connection.
''' </summary>
Public Interface ICentroDeResultadoDAL

   Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

   ''' <summary>
   ''' Both filters default to 0 through "= Nothing", so a call with only BDados passes 0 for both
   ''' codes.
   ''' </summary>
   Function _consultar(ByRef BDados As BancoDeDados,
                       Optional CdCentroDeResultado As Integer = Nothing,
                       Optional CdPessoaUsuaria As Integer = Nothing) As Common.DbDataReader

   Function _obter(ByRef BDados As BancoDeDados,
                   ByRef CdCentroDeResultado As Integer,
                   ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader

   Sub _incluir(ByRef BDados As BancoDeDados, ByRef CentroDeResultadoBO As CentroDeResultadoBO)

   Sub _alterar(ByRef BDados As BancoDeDados, ByRef CentroDeResultadoBO As CentroDeResultadoBO)

   Sub _excluir(ByRef BDados As BancoDeDados,
                ByRef CdCentroDeResultado As Integer,
                ByRef CdPessoaUsuaria As Integer)

   Function _existe(ByRef BDados As BancoDeDados,
                    ByRef CdCentroDeResultado As Integer,
                    ByRef CdPessoaUsuaria As Integer) As Boolean

   Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                             ByRef CdCentroDeResultado As Integer,
                             ByRef CdPessoaUsuaria As Integer) As Integer

   ''' <summary>
   ''' The two update members are Subs and the two validate members return Boolean. The record-level
   ''' update and validate members take the same CentroDeResultadoBO type as _incluir and _alterar.
   ''' </summary>
   Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CentroDeResultadoBO As CentroDeResultadoBO)
   Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
   Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
   Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CentroDeResultadoBO As CentroDeResultadoBO) As Boolean
End Interface
