Imports System.Configuration

''' <summary>
''' The system's key with the BeBlue cashback service, from the setting DsChaveSistemaNaBeblue.
''' </summary>
Public Class BeBlue
    Public Shared ReadOnly DsChaveSistemaNaBeblue As String = ConfigurationManager.AppSettings("DsChaveSistemaNaBeblue")
End Class
