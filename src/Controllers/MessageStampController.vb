' Serves the message stamp page and tells the view whether to use its mobile layout. The action
' copies the first two query string values into view data. It then decrypts the second value
' through CommonModel, passing the first as an integer, to learn the device type. MobileMode is
' set to 1 for smp or imp devices and to 0 otherwise.
Imports System.Collections
Imports System.Web
Imports System.Web.Mvc

Namespace Controllers
    Public Class MessageStampController
        Inherits System.Web.Mvc.Controller

        '
        ' GET: /MessageStamp/MessageStamp
        Function MessageStamp() As ActionResult
            Dim DeviceType As String
            Dim objDecryptRtn As Hashtable
            Dim QVal, QData As String
            Dim objCommonModel As CommonModel

            If Request.QueryString.Count > 0 Then
                QVal = String.Empty : QData = String.Empty
                If Not Request.QueryString(0) Is Nothing Then
                    QVal = Request.QueryString(0)
                End If
                If Request.QueryString.Count > 1 AndAlso Not Request.QueryString(1) Is Nothing Then
                    QData = Request.QueryString(1)
                End If
                ViewData("Qval") = QVal
                ViewData("Qdata") = QData

                objDecryptRtn = New Hashtable
                ' WebCm is the fallback, so a missing or empty second value gives MobileMode 0.
                DeviceType = CMModeType.WebCm
                If QData <> "" Then
                    objCommonModel = New CommonModel
                    ' QVal must be integer text whenever QData is present, because CInt converts
                    ' it before decryption.
                    objDecryptRtn = objCommonModel.GetDcryptQueryString(CInt(QVal), QData)
                    DeviceType = objDecryptRtn("DeviceType").ToString
                    If Not objCommonModel Is Nothing Then objCommonModel = Nothing
                End If
                If Not objDecryptRtn Is Nothing Then objDecryptRtn.Clear() : objDecryptRtn = Nothing

                If DeviceType = CMModeType.smp OrElse DeviceType = CMModeType.imp Then
                    ViewData("MobileMode") = 1
                Else
                    ViewData("MobileMode") = 0
                End If
            Else
                ViewData("MobileMode") = 0
            End If

            Return View()
        End Function

    End Class
End Namespace
