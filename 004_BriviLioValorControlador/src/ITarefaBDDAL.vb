' Declares data access for database tasks: a query by optional task id, completion date and flag,
' database or client, plus CRUD calls addressed by IdBD. It also has two NFCe mode calls per
' NoInterface and a call that marks a database's task as done. The two Runtime imports are not
' named by any member.
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

Public Interface ITarefaBDDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' When omitted, IdTarefaBD and DtConclusao arrive as 0 and as a DateTime of zero ticks
    ''' (DateTime.MinValue). IcConcluido defaults to -1, so omission differs from 0.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal IdTarefaBD As Integer = 0,
                        Optional ByVal DtConclusao As DateTime = Nothing,
                        Optional ByVal IcConcluido As Integer = -1,
                        Optional ByVal IdBD As Integer = 0,
                        Optional ByVal IdCliente As Integer = 0) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' Lookup, delete, existence and checksum are addressed by IdBD, not by the IdTarefaBD used as
    ''' a query criterion.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef IdBD As Integer) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef TarefaBDBO As TarefaBDBO)
    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef TarefaBDBO As TarefaBDBO)
    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef IdBD As Integer)
    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef IdBD As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef IdBD As Integer) As Integer

    ''' <summary>
    ''' The OffLine call takes NoInterface and QtMinutoOffLine, while the OnLine call takes only
    ''' NoInterface, all ByVal.
    ''' </summary>
    Sub _colocarClienteParaEmitirNFCeOffLine(ByRef BDados As BancoDeDados, NoInterface As Integer, QtMinutoOffLine As Integer)
    Sub _colocarClienteParaEmitirNFCeOnLine(ByRef BDados As BancoDeDados, NoInterface As Integer)
    ''' <summary>
    ''' IdBD is ByVal here, unlike the ByRef IdBD of _obter and _excluir.
    ''' </summary>
    Sub _atualizaTarefaBDComoConcluido(ByRef BDados As BancoDeDados, IdBD As Integer)

End Interface
