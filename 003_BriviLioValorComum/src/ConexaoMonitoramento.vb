Imports System.Configuration
Imports System.Data.SqlClient

''' <summary>
''' Connection to the monitoring database (the clients' monitoring table that
''' EmpresaUsuariaDALSqlServer reads apart from the station's own database). Its connection string
''' is the setting DsConexaoMonitoramento.
''' </summary>
Public Class ConexaoMonitoramento

    ''' <summary>
    ''' A new, still closed connection; the caller opens it and closes it.
    ''' </summary>
    Public Shared Function ObterConexao() As SqlConnection
        Dim DsConexao As String = ConfigurationManager.AppSettings("DsConexaoMonitoramento")
        If String.IsNullOrEmpty(DsConexao) Then
            Throw New ConfigurationErrorsException("A configuração DsConexaoMonitoramento (conexão do banco de monitoramento) não foi informada.")
        End If
        Return New SqlConnection(DsConexao)
    End Function

End Class
