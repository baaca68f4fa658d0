''' <summary>Runs controller actions on real System.Web objects, as the host does.</summary>
Public Module TestWeb

    ''' <summary>The seeded signed-in session S0001 of user U0001 at terminal T0001.</summary>
    Public Const SignedIn As String = "LoginSId=S0001&TerminalId=T0001&UserId=U0001&UserName=Yamada&DeviceType=1&UserFontSize=2&ApsrvList=127.0.0.1"

    ''' <summary>The seeded signed-in session S0002 of user U0002 at terminal T0002.</summary>
    Public Const SecondTerminal As String = "LoginSId=S0002&TerminalId=T0002&UserId=U0002&DeviceType=1"

    ''' <summary>A controller for a request with the LoginSettings cookie (Nothing: none) and a query string.</summary>
    Public Function Make(Of T As {Controller, New})(Optional ByVal cookie As String = SignedIn, Optional ByVal query As String = "") As T
        Dim request As New HttpRequest("", "http://127.0.0.1/", query)
        If cookie IsNot Nothing Then request.Cookies.Add(New HttpCookie("LoginSettings", cookie))
        Dim context As New HttpContext(request, New HttpResponse(New IO.StringWriter))
        Dim controller As New T
        controller.ControllerContext = New ControllerContext(New HttpContextWrapper(context), New RouteData, controller)
        Return controller
    End Function

    ''' <summary>The data of a JSON answer.</summary>
    Public Function Data(ByVal result As ActionResult) As Object
        Return CType(result, JsonResult).Data
    End Function
End Module
