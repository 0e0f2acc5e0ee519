''' <summary>
'''
''' Classe fabrica para cria os DALs de uso publico da DLL 
'''
''' </summary>
Partial Public Class FabricaDeDados

#Region " Langagem 100% VB.NET "

#Region " MFDContribuintesPorLeitMF "

    ''' <summary>
    ''' The provider is fixed at build time by the FIREBIRD, SQLSERVER, ORACLE or POSTGRES constant.
    ''' If none is defined, the function returns Nothing.
    ''' </summary>
    Public Shared Function FabricarMFDContribuintesPorLeitMFDAL() As IMFDContribuintesPorLeitMFDAL
#If FIREBIRD = 1 Then
        Return New MFDContribuintesPorLeitMFDALFirebird
#ElseIf SQLSERVER = 1 Then
        Return New MFDContribuintesPorLeitMFDALSqlServer
#ElseIf ORACLE = 1 Then
        Return New MFDContribuintesPorLeitMFDALOracle
#ElseIf POSTGRES = 1 Then
        Return New MFDContribuintesPorLeitMFDALPostgres
#End If
    End Function

#End Region


#End Region

End Class
