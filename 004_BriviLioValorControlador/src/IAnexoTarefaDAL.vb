' Declares data access for AnexoTarefaBO records keyed by a single IdAnexoTarefa, with a query
' that can filter by id, by a HrAnexoTarefaInicial to HrAnexoTarefaFinal range and by IdTarefa.
Imports System.Data.Common

Public Interface IAnexoTarefaDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' A DateTime left as Nothing becomes DateTime.MinValue, so an open end of the range arrives as
    ''' that value rather than as a null.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal IdAnexoTarefa As Integer = Nothing, _
                        Optional ByVal HrAnexoTarefaInicial As DateTime = Nothing, _
                        Optional ByVal HrAnexoTarefaFinal As DateTime = Nothing, _
                        Optional ByVal IdTarefa As Integer = Nothing) As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, ByRef IdAnexoTarefa As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef AnexoTarefaBO As AnexoTarefaBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef AnexoTarefaBO As AnexoTarefaBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdAnexoTarefa As Integer)

    Function _existe(ByRef BDados As BancoDeDados, ByRef IdAnexoTarefa As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdAnexoTarefa As Integer) As Integer

End Interface
