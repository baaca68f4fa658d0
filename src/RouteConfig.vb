' Tells MVC how URLs map to controller actions, with Home and Index as defaults when segments are
' omitted.
Imports System.Web.Mvc
Imports System.Web.Routing

Public Module RouteConfig

    Public Sub RegisterRoutes(ByVal routes As RouteCollection)

        ' Requests for .axd handlers, with any trailing path, are excluded so MVC routing leaves
        ' them to their handlers.
        routes.IgnoreRoute("{resource}.axd/{*pathInfo}")

        ' MapRoute を使用して、URL パラメーターの既定のルートを定義します。
        ' 既定では、ルートは、{controller}/{action}/{id} 形式の URL を処理するように
        ' 定義されています。
        routes.MapRoute( _
            "Default", _
            "{controller}/{action}/{id}", _
            New With {.controller = "Home", .action = "Index", .id = UrlParameter.Optional} _
        )
    End Sub

End Module
