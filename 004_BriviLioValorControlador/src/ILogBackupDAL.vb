' Declares data access for backup log rows. It offers the usual lookup, query, insert, update,
' delete, existence and checksum calls, plus extra log and client queries, updates from single
' values or a list, deletion by IdBackup, an error-log call and an id lookup. The import lets
' those extra members name DbDataReader unqualified.
Imports System.Data.Common

Public Interface ILogBackupDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' IcFoiConferidoBackupNuvem defaults to -1 rather than 0, so omitting it differs from passing
    ''' 0. The other criteria default to 0 or "".
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal IdLogBackup As Integer = 0,
                        Optional ByVal DsHashMD5 As String = "",
                        Optional ByVal IcFoiConferidoBackupNuvem As Integer = -1,
                        Optional ByVal IdBackup As Integer = 0,
                        Optional ByVal NmApelido As String = "",
                        Optional ByVal IdCliente As Integer = 0) As System.Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef IdLogBackup As Integer) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef LogBackupBO As LogBackupBO)
    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef LogBackupBO As LogBackupBO)
    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef IdLogBackup As Integer)
    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef IdLogBackup As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef IdLogBackup As Integer) As Integer
    Function _consultarLogBackup(ByRef BDados As BancoDeDados) As DbDataReader
    ''' <summary>
    ''' Two overloads share this name. One takes individual values, with IcFoiConferidoBackupNuvem
    ''' as a Boolean. The other takes a List(Of LogBackupBO). VB chooses by argument list.
    ''' </summary>
    Sub _atualizarLogBackupNoBancoBrivilio(ByRef BDados As BancoDeDados,
            IdLogBackup As Integer, IdBackup As Integer, NoSequenciaBackup As Integer,
            HrBackupNuvem As DateTime, HrBackupCliente As DateTime, DsHashMD5 As String,
                                         IcFoiConferidoBackupNuvem As Boolean)

    Sub _atualizarLogBackupNoBancoBrivilio(ByRef BDados As BancoDeDados, ListLogBackupBO As List(Of LogBackupBO))

    Function _consultarClienteLogBackup(ByRef BDados As BancoDeDados) As DbDataReader
    ''' <summary>
    ''' This and _excluirLogBackup both take only an IdBackup, ByVal.
    ''' </summary>
    Sub _excluirLogBackupAntigos(ByRef BDados As BancoDeDados, IdBackup As Integer)
    Sub _excluirLogBackup(ByRef BDados As BancoDeDados, IdBackup As Integer)
    ''' <summary>
    ''' All arguments after BDados are ByVal: IdCliente, IdModuloSistema, a DsErro text and a
    ''' Boolean IcResultado.
    ''' </summary>
    Sub _atualizarLogNoBancoBrivilio(ByRef BDados As BancoDeDados, IdCliente As Integer, IdModuloSistema As Integer, DsErro As String, IcResultado As Boolean)

    Function _obterIdLogErros(ByRef BDados As BancoDeDados) As Integer

End Interface
