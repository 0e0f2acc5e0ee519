' Builds the SQL text for the Monitoramento table, which holds per-client timestamps for agent
' runs, sync and local, mirror and cloud backups. The SELECT builders turn each timestamp into
' minutes since GETDATE(), then into a readable age and an ERRO/NORMAL/NAO SE APLICA status.
' Callers run the returned strings and must bind the @ parameters each one names; @IdCliente is
' needed only when a nonzero client id was passed. The full selects and _obterNoCheckSumSQLSelect
' share one FROM/JOIN, so their No_CheckSum values for the same client can be compared. The rest
' are plain insert, update, delete and sync-status statements.
Imports System.Text

''' <summary>
''' Holds no state: every member is a Shared function that returns a fresh SQL string, so the
''' builders can be called in any order and from any thread.
''' </summary>
Friend Class MonitoramentoDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim _stbSQL As New StringBuilder
        Return _stbSQL.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal IdCliente As Integer = 0) As String
        Dim _stbSQL As New StringBuilder

        ' Column order here differs from the two-argument overload, which puts IdCliente first and
        ' has no checksum, so readers that access columns by position must match the overload that
        ' built the query.
        _stbSQL.AppendLine("SELECT ")
        _stbSQL.AppendLine("       Monitoramento.DtUltimaExecucaoGAB,")
        _stbSQL.AppendLine("       Monitoramento.DtUltimaSincronizacao,")
        _stbSQL.AppendLine("       Monitoramento.DtUltimBackupLocal,")
        _stbSQL.AppendLine("       Monitoramento.DtUltimoBackupEspelho1,")
        _stbSQL.AppendLine("       Monitoramento.DtUltimoBackupEspelho2,")
        _stbSQL.AppendLine("       Monitoramento.DtUltimoBackupNuvemNaoConfirmado,")
        _stbSQL.AppendLine("       Monitoramento.DtUltimoExecucaoAgente,")
        _stbSQL.AppendLine("       Monitoramento.IdCliente,")
        _stbSQL.AppendLine("       Cliente.NmApelido,")
        ' DATEDIFF counts minute boundaries crossed and the division is integer division, so the
        ' text is truncated. Worked cases: 3000 minutes gives 3000/1440 = 2, shown as "2 DIAS"; 90
        ' gives 90/60 = 1, "1 HORAS"; 45 gives "45 MINUTOS". A timestamp ahead of the server clock
        ' gives a negative count, which falls into the last branch, for example "-10 MINUTOS". A
        ' NULL timestamp gives an empty string.
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimaExecucaoGAB,GETDATE()) Is Null Then '' When DATEDIFF(MINUTE,DtUltimaExecucaoGAB,GETDATE()) >=1440  then Convert(varchar,(DATEDIFF(MINUTE,DtUltimaExecucaoGAB,GETDATE())/1440)) + ' DIAS' When DATEDIFF(MINUTE,DtUltimaExecucaoGAB,GETDATE()) >= 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimaExecucaoGAB,GETDATE())/60)) + ' HORAS' When DATEDIFF(MINUTE,DtUltimaExecucaoGAB,GETDATE()) < 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimaExecucaoGAB,GETDATE()))) + ' MINUTOS' End As MinutoGAB,")
        ' The agent run (GAB), sync and agent timestamps use a 5 minute limit. Above it the status
        ' is ERRO and at or below it NORMAL. A NULL timestamp means the feature is not in use for this
        ' client and shows as NAO SE APLICA.
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimaExecucaoGAB,GETDATE()) Is Null Then 'NAO SE APLICA' When DATEDIFF(MINUTE,DtUltimaExecucaoGAB,GETDATE()) > 5  then 'ERRO' When DATEDIFF(MINUTE,DtUltimaExecucaoGAB,GETDATE()) <= 5 Then 'NORMAL' End As DsErroGAB,")
        ' Same age text as MinutoGAB, built from DtUltimaSincronizacao; every Minuto column
        ' repeats this CASE with only the column name changed.
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimaSincronizacao,GETDATE()) Is Null Then '' When DATEDIFF(MINUTE,DtUltimaSincronizacao,GETDATE()) >=1440  then Convert(varchar,(DATEDIFF(MINUTE,DtUltimaSincronizacao,GETDATE())/1440)) + ' DIAS' When DATEDIFF(MINUTE,DtUltimaSincronizacao,GETDATE()) >= 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimaSincronizacao,GETDATE())/60)) + ' HORAS' When DATEDIFF(MINUTE,DtUltimaSincronizacao,GETDATE()) < 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimaSincronizacao,GETDATE()))) + ' MINUTOS' End As MinutoSincronizacao,")
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimaSincronizacao,GETDATE()) Is Null Then 'NAO SE APLICA' When DATEDIFF(MINUTE,DtUltimaSincronizacao,GETDATE()) > 5  then 'ERRO' When DATEDIFF(MINUTE,DtUltimaSincronizacao,GETDATE()) <= 5 Then 'NORMAL' End As DsErroSincronizacao,")
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimoBackupEspelho1,GETDATE()) Is Null Then '' When DATEDIFF(MINUTE,DtUltimoBackupEspelho1,GETDATE()) >=1440  then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoBackupEspelho1,GETDATE())/1440)) + ' DIAS' When DATEDIFF(MINUTE,DtUltimoBackupEspelho1,GETDATE()) >= 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoBackupEspelho1,GETDATE())/60)) + ' HORAS' When DATEDIFF(MINUTE,DtUltimoBackupEspelho1,GETDATE()) < 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoBackupEspelho1,GETDATE()))) + ' MINUTOS' End As MinutoBackupEspelho1,")
        ' Backup timestamps (mirror 1, mirror 2 and local) tolerate 40 minutes instead of 5: 40
        ' minutes since the last backup is NORMAL, 41 is ERRO, and NULL is NAO SE APLICA.
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimoBackupEspelho1,GETDATE()) Is Null Then 'NAO SE APLICA' When DATEDIFF(MINUTE,DtUltimoBackupEspelho1,GETDATE()) > 40 then 'ERRO' When DATEDIFF(MINUTE,DtUltimoBackupEspelho1,GETDATE()) <= 40 Then 'NORMAL' End As DsErroBackupEspelho1,")
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimoBackupEspelho2,GETDATE()) Is Null Then '' When DATEDIFF(MINUTE,DtUltimoBackupEspelho2,GETDATE()) >=1440  then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoBackupEspelho2,GETDATE())/1440)) + ' DIAS' When DATEDIFF(MINUTE,DtUltimoBackupEspelho2,GETDATE()) >= 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoBackupEspelho2,GETDATE())/60)) + ' HORAS' When DATEDIFF(MINUTE,DtUltimoBackupEspelho2,GETDATE()) < 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoBackupEspelho2,GETDATE()))) + ' MINUTOS' End As MinutoBackupEspelho2,")
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimoBackupEspelho2,GETDATE()) Is Null Then 'NAO SE APLICA' When DATEDIFF(MINUTE,DtUltimoBackupEspelho2,GETDATE()) > 40 then 'ERRO' When DATEDIFF(MINUTE,DtUltimoBackupEspelho2,GETDATE()) <= 40 Then 'NORMAL' End As DsErroBackupEspelho2,")
        ' The local backup column is spelled DtUltimBackupLocal in the table, and every statement
        ' in this class uses that spelling, so it must stay as written.
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimBackupLocal,GETDATE()) Is Null Then '' When DATEDIFF(MINUTE,DtUltimBackupLocal,GETDATE()) >=1440  then Convert(varchar,(DATEDIFF(MINUTE,DtUltimBackupLocal,GETDATE())/1440)) + ' DIAS' When DATEDIFF(MINUTE,DtUltimBackupLocal,GETDATE()) >= 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimBackupLocal,GETDATE())/60)) + ' HORAS' When DATEDIFF(MINUTE,DtUltimBackupLocal,GETDATE()) < 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimBackupLocal,GETDATE()))) + ' MINUTOS' End As MinutoBackupLocal,")
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimBackupLocal,GETDATE()) Is Null Then 'NAO SE APLICA' When DATEDIFF(MINUTE,DtUltimBackupLocal,GETDATE()) > 40 then 'ERRO' When DATEDIFF(MINUTE,DtUltimBackupLocal,GETDATE()) <= 40 Then 'NORMAL' End As DsErroBackupLocal,")
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimoExecucaoAgente,GETDATE()) Is Null Then '' When DATEDIFF(MINUTE,DtUltimoExecucaoAgente,GETDATE()) >=1440  then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoExecucaoAgente,GETDATE())/1440)) + ' DIAS' When DATEDIFF(MINUTE,DtUltimoExecucaoAgente,GETDATE()) >= 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoExecucaoAgente,GETDATE())/60)) + ' HORAS' When DATEDIFF(MINUTE,DtUltimoExecucaoAgente,GETDATE()) < 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoExecucaoAgente,GETDATE()))) + ' MINUTOS' End As MinutoAgente,")
        ' The agent status uses the same 5 minute limit as GAB and sync: a gap of 6 minutes is
        ' enough to show ERRO.
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimoExecucaoAgente,GETDATE()) Is Null Then 'NAO SE APLICA' When DATEDIFF(MINUTE,DtUltimoExecucaoAgente,GETDATE()) > 5 then 'ERRO' When DATEDIFF(MINUTE,DtUltimoExecucaoAgente,GETDATE()) <= 5 Then 'NORMAL' End As DsErroAgente,")
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimoBackupNuvemNaoConfirmado,GETDATE()) Is Null Then '' When DATEDIFF(MINUTE,DtUltimoBackupNuvemNaoConfirmado,GETDATE()) >=1440  then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoBackupNuvemNaoConfirmado,GETDATE())/1440)) + ' DIAS' When DATEDIFF(MINUTE,DtUltimoBackupNuvemNaoConfirmado,GETDATE()) >= 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoBackupNuvemNaoConfirmado,GETDATE())/60)) + ' HORAS' When DATEDIFF(MINUTE,DtUltimoBackupNuvemNaoConfirmado,GETDATE()) < 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoBackupNuvemNaoConfirmado,GETDATE()))) + ' MINUTOS' End As MinutoNuvem,")
        ' In this query and in _obterSQLSelect the cloud status turns to ERRO after 60 minutes,
        ' while the two-argument overload uses 120, so the same row can show different statuses
        ' depending on the builder used.
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimoBackupNuvemNaoConfirmado,GETDATE()) Is Null Then 'NAO SE APLICA' When DATEDIFF(MINUTE,DtUltimoBackupNuvemNaoConfirmado,GETDATE()) > 60  then 'ERRO' When DATEDIFF(MINUTE,DtUltimoBackupNuvemNaoConfirmado,GETDATE()) <= 60 Then 'NORMAL' End As DsErroNuvem,")
        ' BINARY_CHECKSUM(*) folds every column of both joined tables into one integer, so any
        ' change to the client's Monitoramento or Cliente row changes No_CheckSum. It has no
        ' trailing comma because it is the last column.
        _stbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ' WITH (NOLOCK) reads without shared locks, so the status screen does not wait on writers
        ' but may see uncommitted values.
        _stbSQL.AppendLine("FROM   Monitoramento With (NoLock)")
        ' The inner join drops Monitoramento rows whose client has no Cliente record, so such rows
        ' never appear here.
        _stbSQL.AppendLine("       INNER JOIN Cliente With (NoLock) On Cliente.IdCliente = Monitoramento.IdCliente")
        ' The flag starts False because no WHERE has been written yet; the first filter writes
        ' WHERE and any later one writes And.
        Dim flgWhere As Boolean
        ' Only a nonzero id adds the filter; with 0 the query returns every client and the caller
        ' must not rely on @IdCliente being present.
        If IdCliente <> Nothing Then
            If Not flgWhere Then
                _stbSQL.AppendLine("WHERE    ")
                flgWhere = True
            Else
                _stbSQL.AppendLine("         And ")
            End If
            ' The filter goes on its own line after WHERE or And, which works because AppendLine
            ' separates every fragment with a line break.
            _stbSQL.AppendLine("Monitoramento.IdCliente=@IdCliente")
        End If

        Return _stbSQL.ToString

    End Function

    ''' <summary>
    ''' Builds the alert listing: only clients with NoSituacao = 1, optionally one client, and with
    ''' NoServico = 1 only rows where some monitored timestamp is past its limit. Other NoServico
    ''' values leave that extra filter out. There is no checksum column, and the cloud limit is 120
    ''' minutes.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(ByVal IdCliente As Integer, ByVal NoServico As Integer) As String
        Dim _stbSQL As New StringBuilder

        _stbSQL.AppendLine("SELECT ")
        _stbSQL.AppendLine("       Monitoramento.IdCliente,")
        _stbSQL.AppendLine("       Monitoramento.DtUltimaExecucaoGAB,")
        _stbSQL.AppendLine("       Monitoramento.DtUltimaSincronizacao,")
        _stbSQL.AppendLine("       Monitoramento.DtUltimBackupLocal,")
        _stbSQL.AppendLine("       Monitoramento.DtUltimoBackupEspelho1,")
        _stbSQL.AppendLine("       Monitoramento.DtUltimoBackupEspelho2,")
        _stbSQL.AppendLine("       Monitoramento.DtUltimoBackupNuvemNaoConfirmado,")
        _stbSQL.AppendLine("       Monitoramento.DtUltimoExecucaoAgente,")
        _stbSQL.AppendLine("       Cliente.NmApelido,")
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimaExecucaoGAB,GETDATE()) Is Null Then '' When DATEDIFF(MINUTE,DtUltimaExecucaoGAB,GETDATE()) >=1440  then Convert(varchar,(DATEDIFF(MINUTE,DtUltimaExecucaoGAB,GETDATE())/1440)) + ' DIAS' When DATEDIFF(MINUTE,DtUltimaExecucaoGAB,GETDATE()) >= 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimaExecucaoGAB,GETDATE())/60)) + ' HORAS' When DATEDIFF(MINUTE,DtUltimaExecucaoGAB,GETDATE()) < 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimaExecucaoGAB,GETDATE()))) + ' MINUTOS' End As MinutoGAB,")
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimaExecucaoGAB,GETDATE()) Is Null Then 'NAO SE APLICA' When DATEDIFF(MINUTE,DtUltimaExecucaoGAB,GETDATE()) > 5  then 'ERRO' When DATEDIFF(MINUTE,DtUltimaExecucaoGAB,GETDATE()) <= 5 Then 'NORMAL' End As DsErroGAB,")
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimaSincronizacao,GETDATE()) Is Null Then '' When DATEDIFF(MINUTE,DtUltimaSincronizacao,GETDATE()) >=1440  then Convert(varchar,(DATEDIFF(MINUTE,DtUltimaSincronizacao,GETDATE())/1440)) + ' DIAS' When DATEDIFF(MINUTE,DtUltimaSincronizacao,GETDATE()) >= 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimaSincronizacao,GETDATE())/60)) + ' HORAS' When DATEDIFF(MINUTE,DtUltimaSincronizacao,GETDATE()) < 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimaSincronizacao,GETDATE()))) + ' MINUTOS' End As MinutoSincronizacao,")
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimaSincronizacao,GETDATE()) Is Null Then 'NAO SE APLICA' When DATEDIFF(MINUTE,DtUltimaSincronizacao,GETDATE()) > 5  then 'ERRO' When DATEDIFF(MINUTE,DtUltimaSincronizacao,GETDATE()) <= 5 Then 'NORMAL' End As DsErroSincronizacao,")
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimoBackupEspelho1,GETDATE()) Is Null Then '' When DATEDIFF(MINUTE,DtUltimoBackupEspelho1,GETDATE()) >=1440  then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoBackupEspelho1,GETDATE())/1440)) + ' DIAS' When DATEDIFF(MINUTE,DtUltimoBackupEspelho1,GETDATE()) >= 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoBackupEspelho1,GETDATE())/60)) + ' HORAS' When DATEDIFF(MINUTE,DtUltimoBackupEspelho1,GETDATE()) < 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoBackupEspelho1,GETDATE()))) + ' MINUTOS' End As MinutoBackupEspelho1,")
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimoBackupEspelho1,GETDATE()) Is Null Then 'NAO SE APLICA' When DATEDIFF(MINUTE,DtUltimoBackupEspelho1,GETDATE()) > 40 then 'ERRO' When DATEDIFF(MINUTE,DtUltimoBackupEspelho1,GETDATE()) <= 40 Then 'NORMAL' End As DsErroBackupEspelho1,")
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimoBackupEspelho2,GETDATE()) Is Null Then '' When DATEDIFF(MINUTE,DtUltimoBackupEspelho2,GETDATE()) >=1440  then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoBackupEspelho2,GETDATE())/1440)) + ' DIAS' When DATEDIFF(MINUTE,DtUltimoBackupEspelho2,GETDATE()) >= 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoBackupEspelho2,GETDATE())/60)) + ' HORAS' When DATEDIFF(MINUTE,DtUltimoBackupEspelho2,GETDATE()) < 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoBackupEspelho2,GETDATE()))) + ' MINUTOS' End As MinutoBackupEspelho2,")
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimoBackupEspelho2,GETDATE()) Is Null Then 'NAO SE APLICA' When DATEDIFF(MINUTE,DtUltimoBackupEspelho2,GETDATE()) > 40 then 'ERRO' When DATEDIFF(MINUTE,DtUltimoBackupEspelho2,GETDATE()) <= 40 Then 'NORMAL' End As DsErroBackupEspelho2,")
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimBackupLocal,GETDATE()) Is Null Then '' When DATEDIFF(MINUTE,DtUltimBackupLocal,GETDATE()) >=1440  then Convert(varchar,(DATEDIFF(MINUTE,DtUltimBackupLocal,GETDATE())/1440)) + ' DIAS' When DATEDIFF(MINUTE,DtUltimBackupLocal,GETDATE()) >= 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimBackupLocal,GETDATE())/60)) + ' HORAS' When DATEDIFF(MINUTE,DtUltimBackupLocal,GETDATE()) < 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimBackupLocal,GETDATE()))) + ' MINUTOS' End As MinutoBackupLocal,")
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimBackupLocal,GETDATE()) Is Null Then 'NAO SE APLICA' When DATEDIFF(MINUTE,DtUltimBackupLocal,GETDATE()) > 40 then 'ERRO' When DATEDIFF(MINUTE,DtUltimBackupLocal,GETDATE()) <= 40 Then 'NORMAL' End As DsErroBackupLocal,")
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimoExecucaoAgente,GETDATE()) Is Null Then '' When DATEDIFF(MINUTE,DtUltimoExecucaoAgente,GETDATE()) >=1440  then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoExecucaoAgente,GETDATE())/1440)) + ' DIAS' When DATEDIFF(MINUTE,DtUltimoExecucaoAgente,GETDATE()) >= 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoExecucaoAgente,GETDATE())/60)) + ' HORAS' When DATEDIFF(MINUTE,DtUltimoExecucaoAgente,GETDATE()) < 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoExecucaoAgente,GETDATE()))) + ' MINUTOS' End As MinutoAgente,")
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimoExecucaoAgente,GETDATE()) Is Null Then 'NAO SE APLICA' When DATEDIFF(MINUTE,DtUltimoExecucaoAgente,GETDATE()) > 5 then 'ERRO' When DATEDIFF(MINUTE,DtUltimoExecucaoAgente,GETDATE()) <= 5 Then 'NORMAL' End As DsErroAgente,")
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimoBackupNuvemNaoConfirmado,GETDATE()) Is Null Then '' When DATEDIFF(MINUTE,DtUltimoBackupNuvemNaoConfirmado,GETDATE()) >=1440  then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoBackupNuvemNaoConfirmado,GETDATE())/1440)) + ' DIAS' When DATEDIFF(MINUTE,DtUltimoBackupNuvemNaoConfirmado,GETDATE()) >= 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoBackupNuvemNaoConfirmado,GETDATE())/60)) + ' HORAS' When DATEDIFF(MINUTE,DtUltimoBackupNuvemNaoConfirmado,GETDATE()) < 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoBackupNuvemNaoConfirmado,GETDATE()))) + ' MINUTOS' End As MinutoNuvem,")
        ' Unlike the other selects, this last column ends without a comma because no checksum
        ' follows it, and the cloud limit here is 120 minutes in both the status and the NoServico
        ' filter.
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimoBackupNuvemNaoConfirmado,GETDATE()) Is Null Then 'NAO SE APLICA' When DATEDIFF(MINUTE,DtUltimoBackupNuvemNaoConfirmado,GETDATE()) > 120  then 'ERRO' When DATEDIFF(MINUTE,DtUltimoBackupNuvemNaoConfirmado,GETDATE()) <= 120 Then 'NORMAL' End As DsErroNuvem")
        _stbSQL.AppendLine("FROM   Monitoramento With (NoLock)")
        _stbSQL.AppendLine("       INNER JOIN Cliente  With (NoLock) On Cliente.IdCliente = Monitoramento.IdCliente")
        ' The WHERE is written up front for the active-client filter, so every optional filter
        ' that follows must start with And.
        _stbSQL.AppendLine("Where Cliente.NoSituacao = 1")
        ' Starting the flag at True keeps both optional blocks on the And branch; the WHERE
        ' branches below are never taken in this overload.
        Dim flgWhere As Boolean = True
        If IdCliente <> Nothing Then
            If Not flgWhere Then
                _stbSQL.AppendLine("WHERE    ")
                flgWhere = True
            Else
                _stbSQL.AppendLine("         And ")
            End If
            _stbSQL.AppendLine("Monitoramento.IdCliente=@IdCliente")
        End If

        ' With IdCliente = 5 and NoServico = 1 the text ends "Where Cliente.NoSituacao = 1 And
        ' Monitoramento.IdCliente=@IdCliente And (...)", so all three conditions must hold.
        If NoServico = 1 Then
            If Not flgWhere Then
                _stbSQL.AppendLine("WHERE    ")
                flgWhere = True
            Else
                _stbSQL.AppendLine("         And ")
            End If
            ' IsNull(..., 0) turns a NULL timestamp into a 0 minute gap, so features a client does
            ' not use (NAO SE APLICA) never make the row match.
            _stbSQL.AppendLine("(IsNull(DateDiff(Minute, DtUltimaExecucaoGAB, GETDATE()), 0) > 5")
            _stbSQL.AppendLine("Or IsNull(DATEDIFF(MINUTE,DtUltimaSincronizacao,GETDATE()),0) > 5")
            _stbSQL.AppendLine("Or IsNull(DATEDIFF(MINUTE,DtUltimBackupLocal,GETDATE()),0) > 40")
            _stbSQL.AppendLine("Or IsNull(DATEDIFF(MINUTE,DtUltimoBackupEspelho1,GETDATE()),0) > 40")
            _stbSQL.AppendLine("Or IsNull(DATEDIFF(MINUTE,DtUltimoBackupEspelho2,GETDATE()),0) > 40")
            _stbSQL.AppendLine("Or IsNull(DATEDIFF(MINUTE,DtUltimoExecucaoAgente,GETDATE()),0) > 5")
            ' The opening and closing parentheses wrap the whole OR chain; without them the And
            ' before it would bind only to the first condition, and any single overdue timestamp
            ' would return inactive or other clients' rows.
            _stbSQL.AppendLine("Or IsNull(DATEDIFF(MINUTE,DtUltimoBackupNuvemNaoConfirmado,GETDATE()),0) > 120)")
        End If

        Return _stbSQL.ToString

    End Function

    Friend Shared Function _alterarDtBackupNuvemNaoConfirmadoSQL(IdCliente As Integer, DtBackupCliente As System.DateTime)
        Dim _stbSQL As New StringBuilder

        _stbSQL.AppendLine("UpDate Monitoramento")
        _stbSQL.AppendLine("Set    DtUltimoBackupNuvemNaoConfirmado =@DtBackupCliente")
        _stbSQL.AppendLine("Where  IdCliente =@IdCliente")

        Return _stbSQL.ToString
    End Function

    ''' <summary>
    ''' Same columns, thresholds and checksum as the one-argument _consultarSQLSelect, so a screen
    ''' can load one client with the same layout it uses for the list. IdCliente is ByRef but only
    ''' read, and 0 returns all clients.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef IdCliente As Integer) As String
        Dim _stbSQL As New StringBuilder

        _stbSQL.AppendLine("SELECT ")
        _stbSQL.AppendLine("       Monitoramento.DtUltimaExecucaoGAB,")
        _stbSQL.AppendLine("       Monitoramento.DtUltimaSincronizacao,")
        _stbSQL.AppendLine("       Monitoramento.DtUltimBackupLocal,")
        _stbSQL.AppendLine("       Monitoramento.DtUltimoBackupEspelho1,")
        _stbSQL.AppendLine("       Monitoramento.DtUltimoBackupEspelho2,")
        _stbSQL.AppendLine("       Monitoramento.DtUltimoBackupNuvemNaoConfirmado,")
        _stbSQL.AppendLine("       Monitoramento.DtUltimoExecucaoAgente,")
        _stbSQL.AppendLine("       Monitoramento.IdCliente,")
        _stbSQL.AppendLine("       Cliente.NmApelido,")
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimaExecucaoGAB,GETDATE()) Is Null Then '' When DATEDIFF(MINUTE,DtUltimaExecucaoGAB,GETDATE()) >=1440  then Convert(varchar,(DATEDIFF(MINUTE,DtUltimaExecucaoGAB,GETDATE())/1440)) + ' DIAS' When DATEDIFF(MINUTE,DtUltimaExecucaoGAB,GETDATE()) >= 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimaExecucaoGAB,GETDATE())/60)) + ' HORAS' When DATEDIFF(MINUTE,DtUltimaExecucaoGAB,GETDATE()) < 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimaExecucaoGAB,GETDATE()))) + ' MINUTOS' End As MinutoGAB,")
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimaExecucaoGAB,GETDATE()) Is Null Then 'NAO SE APLICA' When DATEDIFF(MINUTE,DtUltimaExecucaoGAB,GETDATE()) > 5  then 'ERRO' When DATEDIFF(MINUTE,DtUltimaExecucaoGAB,GETDATE()) <= 5 Then 'NORMAL' End As DsErroGAB,")
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimaSincronizacao,GETDATE()) Is Null Then '' When DATEDIFF(MINUTE,DtUltimaSincronizacao,GETDATE()) >=1440  then Convert(varchar,(DATEDIFF(MINUTE,DtUltimaSincronizacao,GETDATE())/1440)) + ' DIAS' When DATEDIFF(MINUTE,DtUltimaSincronizacao,GETDATE()) >= 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimaSincronizacao,GETDATE())/60)) + ' HORAS' When DATEDIFF(MINUTE,DtUltimaSincronizacao,GETDATE()) < 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimaSincronizacao,GETDATE()))) + ' MINUTOS' End As MinutoSincronizacao,")
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimaSincronizacao,GETDATE()) Is Null Then 'NAO SE APLICA' When DATEDIFF(MINUTE,DtUltimaSincronizacao,GETDATE()) > 5  then 'ERRO' When DATEDIFF(MINUTE,DtUltimaSincronizacao,GETDATE()) <= 5 Then 'NORMAL' End As DsErroSincronizacao,")
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimoBackupEspelho1,GETDATE()) Is Null Then '' When DATEDIFF(MINUTE,DtUltimoBackupEspelho1,GETDATE()) >=1440  then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoBackupEspelho1,GETDATE())/1440)) + ' DIAS' When DATEDIFF(MINUTE,DtUltimoBackupEspelho1,GETDATE()) >= 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoBackupEspelho1,GETDATE())/60)) + ' HORAS' When DATEDIFF(MINUTE,DtUltimoBackupEspelho1,GETDATE()) < 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoBackupEspelho1,GETDATE()))) + ' MINUTOS' End As MinutoBackupEspelho1,")
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimoBackupEspelho1,GETDATE()) Is Null Then 'NAO SE APLICA' When DATEDIFF(MINUTE,DtUltimoBackupEspelho1,GETDATE()) > 40 then 'ERRO' When DATEDIFF(MINUTE,DtUltimoBackupEspelho1,GETDATE()) <= 40 Then 'NORMAL' End As DsErroBackupEspelho1,")
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimoBackupEspelho2,GETDATE()) Is Null Then '' When DATEDIFF(MINUTE,DtUltimoBackupEspelho2,GETDATE()) >=1440  then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoBackupEspelho2,GETDATE())/1440)) + ' DIAS' When DATEDIFF(MINUTE,DtUltimoBackupEspelho2,GETDATE()) >= 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoBackupEspelho2,GETDATE())/60)) + ' HORAS' When DATEDIFF(MINUTE,DtUltimoBackupEspelho2,GETDATE()) < 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoBackupEspelho2,GETDATE()))) + ' MINUTOS' End As MinutoBackupEspelho2,")
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimoBackupEspelho2,GETDATE()) Is Null Then 'NAO SE APLICA' When DATEDIFF(MINUTE,DtUltimoBackupEspelho2,GETDATE()) > 40 then 'ERRO' When DATEDIFF(MINUTE,DtUltimoBackupEspelho2,GETDATE()) <= 40 Then 'NORMAL' End As DsErroBackupEspelho2,")
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimBackupLocal,GETDATE()) Is Null Then '' When DATEDIFF(MINUTE,DtUltimBackupLocal,GETDATE()) >=1440  then Convert(varchar,(DATEDIFF(MINUTE,DtUltimBackupLocal,GETDATE())/1440)) + ' DIAS' When DATEDIFF(MINUTE,DtUltimBackupLocal,GETDATE()) >= 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimBackupLocal,GETDATE())/60)) + ' HORAS' When DATEDIFF(MINUTE,DtUltimBackupLocal,GETDATE()) < 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimBackupLocal,GETDATE()))) + ' MINUTOS' End As MinutoBackupLocal,")
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimBackupLocal,GETDATE()) Is Null Then 'NAO SE APLICA' When DATEDIFF(MINUTE,DtUltimBackupLocal,GETDATE()) > 40 then 'ERRO' When DATEDIFF(MINUTE,DtUltimBackupLocal,GETDATE()) <= 40 Then 'NORMAL' End As DsErroBackupLocal,")
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimoExecucaoAgente,GETDATE()) Is Null Then '' When DATEDIFF(MINUTE,DtUltimoExecucaoAgente,GETDATE()) >=1440  then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoExecucaoAgente,GETDATE())/1440)) + ' DIAS' When DATEDIFF(MINUTE,DtUltimoExecucaoAgente,GETDATE()) >= 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoExecucaoAgente,GETDATE())/60)) + ' HORAS' When DATEDIFF(MINUTE,DtUltimoExecucaoAgente,GETDATE()) < 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoExecucaoAgente,GETDATE()))) + ' MINUTOS' End As MinutoAgente,")
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimoExecucaoAgente,GETDATE()) Is Null Then 'NAO SE APLICA' When DATEDIFF(MINUTE,DtUltimoExecucaoAgente,GETDATE()) > 5 then 'ERRO' When DATEDIFF(MINUTE,DtUltimoExecucaoAgente,GETDATE()) <= 5 Then 'NORMAL' End As DsErroAgente,")
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimoBackupNuvemNaoConfirmado,GETDATE()) Is Null Then '' When DATEDIFF(MINUTE,DtUltimoBackupNuvemNaoConfirmado,GETDATE()) >=1440  then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoBackupNuvemNaoConfirmado,GETDATE())/1440)) + ' DIAS' When DATEDIFF(MINUTE,DtUltimoBackupNuvemNaoConfirmado,GETDATE()) >= 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoBackupNuvemNaoConfirmado,GETDATE())/60)) + ' HORAS' When DATEDIFF(MINUTE,DtUltimoBackupNuvemNaoConfirmado,GETDATE()) < 60 Then Convert(varchar,(DATEDIFF(MINUTE,DtUltimoBackupNuvemNaoConfirmado,GETDATE()))) + ' MINUTOS' End As MinutoNuvem,")
        ' Cloud limit of 60 minutes, matching _consultarSQLSelect but not the 120 used by the
        ' alert overload.
        _stbSQL.AppendLine("       Case  When DATEDIFF(MINUTE,DtUltimoBackupNuvemNaoConfirmado,GETDATE()) Is Null Then 'NAO SE APLICA' When DATEDIFF(MINUTE,DtUltimoBackupNuvemNaoConfirmado,GETDATE()) > 60  then 'ERRO' When DATEDIFF(MINUTE,DtUltimoBackupNuvemNaoConfirmado,GETDATE()) <= 60 Then 'NORMAL' End As DsErroNuvem,")
        _stbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _stbSQL.AppendLine("FROM   Monitoramento With (NoLock)")
        ' The missing space before On is valid T-SQL because the closing parenthesis of the hint
        ' already separates the tokens.
        _stbSQL.AppendLine("       INNER JOIN Cliente  With (NoLock)On Cliente.IdCliente = Monitoramento.IdCliente")
        Dim flgWhere As Boolean
        If IdCliente <> Nothing Then
            If Not flgWhere Then
                _stbSQL.AppendLine("WHERE    ")
                flgWhere = True
            Else
                _stbSQL.AppendLine("         And ")
            End If
            _stbSQL.AppendLine("Monitoramento.IdCliente=@IdCliente")
        End If

        Return _stbSQL.ToString

    End Function

    ''' <summary>
    ''' Reads Monitoramento alone, without the Cliente join, so it finds a row for a client id even
    ''' when no Cliente record matches; a caller can test whether the result has rows before
    ''' choosing insert or update.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef IdCliente As Integer) As String
        Dim _stbSQL As New StringBuilder

        _stbSQL.AppendLine("SELECT ")
        _stbSQL.AppendLine("       Monitoramento.DtUltimaExecucaoGAB,")
        _stbSQL.AppendLine("       Monitoramento.DtUltimaSincronizacao,")
        _stbSQL.AppendLine("       Monitoramento.DtUltimBackupLocal,")
        _stbSQL.AppendLine("       Monitoramento.DtUltimoBackupEspelho1,")
        _stbSQL.AppendLine("       Monitoramento.DtUltimoBackupEspelho2,")
        _stbSQL.AppendLine("       Monitoramento.DtUltimoBackupNuvemNaoConfirmado,")
        _stbSQL.AppendLine("       Monitoramento.DtUltimoExecucaoAgente,")
        _stbSQL.AppendLine("       Monitoramento.IdCliente")
        ' No checksum or computed columns here: only raw values are needed to test whether a row
        ' exists.
        _stbSQL.AppendLine("FROM   Monitoramento With (NoLock)")
        Dim flgWhere As Boolean
        If IdCliente <> Nothing Then
            If Not flgWhere Then
                _stbSQL.AppendLine("WHERE    ")
                flgWhere = True
            Else
                _stbSQL.AppendLine("         And ")
            End If
            _stbSQL.AppendLine("Monitoramento.IdCliente=@IdCliente")
        End If

        Return _stbSQL.ToString

    End Function

    ''' <summary>
    ''' Returns only the checksum, built over the same FROM and JOIN as the full selects, so for the
    ''' same client its value equals the No_CheckSum column there. A caller can compare the two to
    ''' see whether the row changed without reloading every column. With IdCliente = 0 it returns
    ''' one checksum per client.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef IdCliente As Integer) As String
        Dim _stbSQL As New StringBuilder

        _stbSQL.AppendLine("SELECT ")
        _stbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _stbSQL.AppendLine("FROM   Monitoramento With (NoLock)")
        _stbSQL.AppendLine("       INNER JOIN Cliente With (NoLock) On Cliente.IdCliente = Monitoramento.IdCliente")
        Dim flgWhere As Boolean
        If IdCliente <> Nothing Then
            If Not flgWhere Then
                _stbSQL.AppendLine("WHERE    ")
                flgWhere = True
            Else
                _stbSQL.AppendLine("         And ")
            End If
            _stbSQL.AppendLine("Monitoramento.IdCliente=@IdCliente")
        End If

        Return _stbSQL.ToString
    End Function

    ''' <summary>
    ''' Inserts one row; the caller must bind all eight parameters, using DBNull for any timestamp a
    ''' client does not use, because those NULLs are what the selects report as NAO SE APLICA.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim _stbSQL As New StringBuilder

        _stbSQL.AppendLine("INSERT INTO Monitoramento")
        _stbSQL.AppendLine("           (DtUltimaExecucaoGAB")
        _stbSQL.AppendLine("           ,DtUltimaSincronizacao")
        _stbSQL.AppendLine("           ,DtUltimBackupLocal")
        _stbSQL.AppendLine("           ,DtUltimoBackupEspelho1")
        _stbSQL.AppendLine("           ,DtUltimoBackupEspelho2")
        _stbSQL.AppendLine("           ,DtUltimoBackupNuvemNaoConfirmado")
        _stbSQL.AppendLine("           ,DtUltimoExecucaoAgente")
        _stbSQL.AppendLine("           ,IdCliente)")
        _stbSQL.AppendLine("VALUES")
        _stbSQL.AppendLine("           (@DtUltimaExecucaoGAB")
        _stbSQL.AppendLine("           ,@DtUltimaSincronizacao")
        _stbSQL.AppendLine("           ,@DtUltimBackupLocal")
        _stbSQL.AppendLine("           ,@DtUltimoBackupEspelho1")
        _stbSQL.AppendLine("           ,@DtUltimoBackupEspelho2")
        _stbSQL.AppendLine("           ,@DtUltimoBackupNuvemNaoConfirmado")
        _stbSQL.AppendLine("           ,@DtUltimoExecucaoAgente")
        _stbSQL.AppendLine("           ,@IdCliente)")

        Return _stbSQL.ToString
    End Function

    ''' <summary>
    ''' Overwrites all seven timestamps at once, so a caller that wants to change one must first
    ''' load and pass back the current values of the others, or they are replaced with what was
    ''' bound.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim _stbSQL As New StringBuilder

        _stbSQL.AppendLine("Update Monitoramento")
        _stbSQL.AppendLine("SET    DtUltimaExecucaoGAB = @DtUltimaExecucaoGAB")
        _stbSQL.AppendLine("      ,DtUltimaSincronizacao = @DtUltimaSincronizacao")
        _stbSQL.AppendLine("      ,DtUltimBackupLocal = @DtUltimBackupLocal")
        _stbSQL.AppendLine("      ,DtUltimoBackupEspelho1 = @DtUltimoBackupEspelho1")
        _stbSQL.AppendLine("      ,DtUltimoBackupEspelho2 = @DtUltimoBackupEspelho2")
        _stbSQL.AppendLine("      ,DtUltimoBackupNuvemNaoConfirmado = @DtUltimoBackupNuvemNaoConfirmado")
        _stbSQL.AppendLine("      ,DtUltimoExecucaoAgente = @DtUltimoExecucaoAgente")
        ' Matches by client id, so each row stored for that client is updated.
        _stbSQL.AppendLine("WHERE  IdCliente = @IdCliente")

        Return _stbSQL.ToString
    End Function

    Friend Shared Function _consultarSQLDelete() As String
        Dim _stbSQL As New StringBuilder

        _stbSQL.AppendLine("DELETE ")
        _stbSQL.AppendLine("FROM   Monitoramento")
        _stbSQL.AppendLine("WHERE  IdCliente = @IdCliente")

        Return _stbSQL.ToString
    End Function

    ''' <summary>
    ''' Returns for one client whether sync is in use and how many minutes have passed since the
    ''' last sync. It returns no row when the client has no Monitoramento row or no matching Cliente
    ''' row.
    ''' </summary>
    Friend Shared Function _monitoramentoSincronizacaoSQL()
        Dim _stbSQL As New StringBuilder

        ' A NULL sync timestamp gives 0 and any stored value gives 1, so callers can tell "not in
        ' use" apart from "in use".
        _stbSQL.AppendLine("Select Case When DtUltimaSincronizacao Is NULL Then 0")
        _stbSQL.AppendLine("            Else 1")
        _stbSQL.AppendLine("       End As Ic_UtilizaSincronizacao,")
        ' This count is NULL when Ic_UtilizaSincronizacao is 0, so a reader must check the flag
        ' before reading the number; a timestamp 7 minutes old gives 7.
        _stbSQL.AppendLine("       DateDiff(Minute, DtUltimaSincronizacao, getdate()) As Qt_MinutosUltimaSincronizacao")
        _stbSQL.AppendLine("From   Monitoramento With (NoLock) ")
        _stbSQL.AppendLine("       INNER JOIN Cliente With (NoLock) ON Cliente.IdCliente = Monitoramento.IdCliente")
        ' The filter uses the Cliente side of the join, so the client must exist in both tables
        ' for a row to come back.
        _stbSQL.AppendLine("WHERE  Cliente.IdCliente =@IdCliente")

        Return _stbSQL.ToString
    End Function


End Class
