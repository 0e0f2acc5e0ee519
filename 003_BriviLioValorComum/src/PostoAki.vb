Imports System.Configuration

''' <summary>
''' The system's integration token with the PostoAki loyalty service, from the setting
''' DsTokenIntegracaoPostoAki.
''' </summary>
Public Class PostoAki
    Public Shared ReadOnly DsTokenIntegracao As String = ConfigurationManager.AppSettings("DsTokenIntegracaoPostoAki")
End Class
