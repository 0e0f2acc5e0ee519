' Adds HandleErrorAttribute as a global filter so it applies to every MVC action.
Imports System.Web.Mvc
Public Class FilterConfig
    Public Shared Sub RegisterGlobalFilters(ByVal filters As System.Web.Mvc.GlobalFilterCollection)
        filters.Add(New HandleErrorAttribute)
    End Sub
End Class
