Imports System.Web.Mvc

Namespace Controllers
    ''' <summary>
    ''' Serves one page action that renders its view without setting any ViewData.
    ''' </summary>
    Public Class MessageEntryMoblieController
        Inherits System.Web.Mvc.Controller

        '
        'メッセージ入力
        '
        Function MessageEntryMoblie() As ActionResult
            Return View()
        End Function

    End Class

End Namespace
