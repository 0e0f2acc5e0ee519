Imports System.Web.Http
Imports System.Web.Mvc
Imports System.Web.Routing

''' <summary>
''' The application class Global.asax names. At start it hands the business layer's connection
''' factories to BancoDeDados, registers the global filters and the Web API route, and routes
''' {controller}/{action}/{id} with Home/Index as the default, which the terminals call.
''' </summary>
Public Class MvcApplication
    Inherits System.Web.HttpApplication

    Protected Sub Application_Start()
        BriviLio.Valor.Comum.BancoDeDados.ObterConexaoDoModulo = Function(Modulo, DsConexao) BriviLio.Valor.FabricaDeDados.ObterConexao(Modulo, DsConexao)
        BriviLio.Valor.Comum.BancoDeDados.ObterConexaoDoControlador = Function(NmControlador, DsConexao) BriviLio.Valor.Controlador.FabricaDeDados.ObterConexao(NmControlador, DsConexao)

        FilterConfig.RegisterGlobalFilters(GlobalFilters.Filters)
        WebApiConfig.Register(GlobalConfiguration.Configuration)
        RouteTable.Routes.MapRoute(
            name:="Default",
            url:="{controller}/{action}/{id}",
            defaults:=New With {.controller = "Home", .action = "Index", .id = UrlParameter.Optional}
        )
    End Sub

End Class
