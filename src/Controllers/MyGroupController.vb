' Serves the personal address group pages and a set of JSON actions that read and change those
' groups. The page actions copy the first two query string values into view data, and MyGroupEdit
' also decrypts them to choose a mobile or desktop layout. The JSON actions all follow one shape.
' Each builds a log writer and a CommonFunction bound to this controller, takes the terminal id
' and session id from it, and calls the matching CmMessageModel method. It logs start, error and
' end, then returns the model's result as JSON.
Imports System.Collections
Imports System.Web
Imports System.Web.Mvc
Imports System.Xml.Serialization

Namespace Controllers
    ''' <summary>
    ''' The class holds no fields, and each action creates the objects it needs per call, so nothing
    ''' is shared between requests.
    ''' </summary>
    Public Class MyGroupController
        Inherits System.Web.Mvc.Controller

        '
        ' GET: /MyGroup/MyGroupEdit
        Function MyGroupEdit() As ActionResult
            ' MyGroupEdit detects the device the same way as the message stamp page: MobileMode is
            ' 1 only when the decrypted DeviceType is smp or imp, and 0 when there is no query
            ' string or the second value is empty.
            Dim DeviceType As String
            Dim objDecryptRtn As Hashtable
            Dim QVal, QData As String
            Dim objCommonModel As CommonModel

            ' Qval and Qdata are taken from the first and second query string values by position,
            ' not by key, so callers must send them in that order.
            If Request.QueryString.Count > 0 Then
                ' Both values start empty, so a missing or null value reaches the view as an empty
                ' string rather than Nothing.
                QVal = String.Empty : QData = String.Empty
                If Not Request.QueryString(0) Is Nothing Then
                    QVal = Request.QueryString(0)
                End If
                ' The count check comes first because AndAlso short-circuits; indexing
                ' QueryString(1) on a one-item collection would throw.
                If Request.QueryString.Count > 1 AndAlso Not Request.QueryString(1) Is Nothing Then
                    QData = Request.QueryString(1)
                End If
                ViewData("Qval") = QVal
                ViewData("Qdata") = QData

                If Not QData Is Nothing Then
                    '端末種別の取得
                    objDecryptRtn = New Hashtable
                    ' WebCm is used when no encrypted data came, which leads to MobileMode 0; for
                    ' example, ?a=5 alone gives QVal "5", QData "" and the desktop layout.
                    DeviceType = CMModeType.WebCm
                    If QData <> "" Then
                        objCommonModel = New CommonModel
                        ' QVal is converted with CInt, so it must be integer text here, and the
                        ' returned table must hold a DeviceType entry, which the next line reads.
                        objDecryptRtn = objCommonModel.GetDcryptQueryString(CInt(QVal), QData)
                        DeviceType = objDecryptRtn("DeviceType").ToString
                        If Not objCommonModel Is Nothing Then objCommonModel = Nothing
                    End If
                    ' The table is only needed for DeviceType, so it is emptied and released once
                    ' that value has been copied out.
                    If Not objDecryptRtn Is Nothing Then objDecryptRtn.Clear() : objDecryptRtn = Nothing

                    If DeviceType = CMModeType.smp OrElse DeviceType = CMModeType.imp Then
                        ViewData("MobileMode") = 1
                    Else
                        ViewData("MobileMode") = 0
                    End If
                End If

            Else
                ' With no query string there is nothing to decrypt, and Qval and Qdata are not
                ' placed in view data at all.
                ViewData("MobileMode") = 0
            End If

            Return View()
        End Function

        '
        ' GET: /MyGroup/MyGroupRegister
        Function MyGroupRegister() As ActionResult
            ' The registration view is rendered without reading the request.
            Return View()
        End Function

        '
        ' GET: /MyGroup/MyGroupSort
        Function MyGroupSort() As ActionResult
            Return View()
        End Function

        '
        ' GET: /MyGroup/MyGroupSelection
        Function MyGroupSelection() As ActionResult

            ' The two positional query values are passed to the view untouched, with no decryption
            ' and no MobileMode, so the view gets neither entry when the query string is empty.
            Dim QVal, QData As String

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
            End If

            Return View()
        End Function

        ''' <summary>アドレス管理グループ情報を更新します</summary>
        ''' <returns>処理結果</returns>
        Function SetAddressGroup(addressGroupId As String _
                                    , addressGroupName As String _
                                    , addressGroupClass As Integer _
                                    , dispNo As String _
                                    , detailInfo As String _
                                    ) As ActionResult

            ' The group's fields are forwarded to CmMessageModel with the terminal and session
            ' ids, and its integer result is returned. Any exception is logged and swallowed,
            ' which leaves intRtn at its default of 0, so the client receives 0 in that case.
            Dim objLogFileManager As New WebFunction.LogFileFunction
            Dim objCommonFunction As New WebFunction.CommonFunction(Me)
            Dim objCmMessageModel As CmMessageModel
            Dim strSession As String = objCommonFunction.SessionId
            Dim strTerminalId As String = objCommonFunction.TerminalId
            Dim intRtn As Integer

            objCmMessageModel = New CmMessageModel
            Try
                ' Start and end entries bracket the call at DEBUG level; the end entry is written
                ' in Finally, so it appears even after a failure.
                objLogFileManager.WriteLog(strTerminalId, WebFunction.LogFileFunction.LogType.DEBUG, "MyGroupController", "SetAddressGroup", "開始 : SessionId = " & strSession)
                intRtn = objCmMessageModel.SetAddressGroup(strTerminalId, strSession, addressGroupId, addressGroupName, addressGroupClass, dispNo, detailInfo)
            Catch ex As System.Exception
                objLogFileManager.WriteLog(strTerminalId, WebFunction.LogFileFunction.LogType.ERR, "MyGroupController", "SetAddressGroup", ex.ToString)
            Finally
                objLogFileManager.WriteLog(strTerminalId, WebFunction.LogFileFunction.LogType.DEBUG, "MyGroupController", "SetAddressGroup", "終了")
                ' Setting these locals to Nothing only drops the references held by this method.
                If Not objLogFileManager Is Nothing Then objLogFileManager = Nothing
                If Not objCommonFunction Is Nothing Then objCommonFunction = Nothing
                If Not objCmMessageModel Is Nothing Then objCmMessageModel = Nothing
            End Try

            ' Json without JsonRequestBehavior.AllowGet rejects GET requests in ASP.NET MVC, so
            ' callers must reach this action by POST.
            Return Json(intRtn)
        End Function

        ''' <summary>アドレス管理グループ情報を削除します</summary>
        ''' <returns>処理結果</returns>
        Function DeleteAddressGroup(addressGroupId As String) As ActionResult

            ' DeleteAddressGroup follows the same pattern as SetAddressGroup: only the group id
            ' goes to CmMessageModel with the terminal and session ids, and the result is its
            ' integer, or 0 if an exception was caught and logged.
            Dim objLogFileManager As New WebFunction.LogFileFunction
            Dim objCommonFunction As New WebFunction.CommonFunction(Me)
            Dim objCmMessageModel As CmMessageModel
            Dim strSession As String = objCommonFunction.SessionId
            Dim strTerminalId As String = objCommonFunction.TerminalId
            Dim intRtn As Integer

            objCmMessageModel = New CmMessageModel
            Try
                objLogFileManager.WriteLog(strTerminalId, WebFunction.LogFileFunction.LogType.DEBUG, "MyGroupController", "DeleteAddressGroup", "開始 : SessionId = " & strSession)
                intRtn = objCmMessageModel.DeleteAddressGroup(strTerminalId, strSession, addressGroupId)
            Catch ex As System.Exception
                objLogFileManager.WriteLog(strTerminalId, WebFunction.LogFileFunction.LogType.ERR, "MyGroupController", "DeleteAddressGroup", ex.ToString)
            Finally
                objLogFileManager.WriteLog(strTerminalId, WebFunction.LogFileFunction.LogType.DEBUG, "MyGroupController", "DeleteAddressGroup", "終了")
                If Not objLogFileManager Is Nothing Then objLogFileManager = Nothing
                If Not objCommonFunction Is Nothing Then objCommonFunction = Nothing
                If Not objCmMessageModel Is Nothing Then objCmMessageModel = Nothing
            End Try

            Return Json(intRtn)
        End Function

        ''' <summary>アドレス管理グループ情報表示順更新処理</summary>
        ''' <returns>処理結果</returns>
        Function UpdateAddressGroupDispNo(addressGroupIdList As String) As ActionResult

            ' addressGroupIdList is forwarded as one unparsed string; this action does not check
            ' its contents, and a caught failure yields 0.
            Dim objLogFileManager As New WebFunction.LogFileFunction
            Dim objCommonFunction As New WebFunction.CommonFunction(Me)
            Dim objCmMessageModel As CmMessageModel
            Dim strSession As String = objCommonFunction.SessionId
            Dim strTerminalId As String = objCommonFunction.TerminalId
            Dim intRtn As Integer

            objCmMessageModel = New CmMessageModel
            Try
                objLogFileManager.WriteLog(strTerminalId, WebFunction.LogFileFunction.LogType.DEBUG, "MyGroupController", "UpdateAddressGroupDispNo", "開始 : SessionId = " & strSession)
                intRtn = objCmMessageModel.UpdateAddressGroupDispNo(strTerminalId, strSession, addressGroupIdList)
            Catch ex As System.Exception
                objLogFileManager.WriteLog(strTerminalId, WebFunction.LogFileFunction.LogType.ERR, "MyGroupController", "UpdateAddressGroupDispNo", ex.ToString)
            Finally
                objLogFileManager.WriteLog(strTerminalId, WebFunction.LogFileFunction.LogType.DEBUG, "MyGroupController", "UpdateAddressGroupDispNo", "終了")
                If Not objLogFileManager Is Nothing Then objLogFileManager = Nothing
                If Not objCommonFunction Is Nothing Then objCommonFunction = Nothing
                If Not objCmMessageModel Is Nothing Then objCmMessageModel = Nothing
            End Try

            Return Json(intRtn)
        End Function

        ''' <summary>アドレス管理グループ情報一覧を取得する</summary>
        ''' <param name="addressGroupClass">[I]アドレス管理グループカテゴリー</param>
        ''' <param name="includeDel">[O]削除データ含むか</param>
        ''' <returns>アドレス管理グループ情報一覧</returns>
        Function GetAddressGroupList(addressGroupClass As Integer, includeDel As Integer) As ActionResult

            ' The group list for addressGroupClass is returned, with includeDel forwarded
            ' unchanged as an integer. objRtn starts as Nothing, so a caught exception produces a
            ' JSON null rather than an empty array.
            Dim objLogFileManager As New WebFunction.LogFileFunction
            Dim objCommonFunction As New WebFunction.CommonFunction(Me)
            Dim objCmMessageModel As CmMessageModel
            Dim strSession As String = objCommonFunction.SessionId
            Dim strTerminalId As String = objCommonFunction.TerminalId
            Dim objRtn As List(Of AddressGroupResultModel) = Nothing

            objCmMessageModel = New CmMessageModel
            Try
                objLogFileManager.WriteLog(strTerminalId, WebFunction.LogFileFunction.LogType.DEBUG, "MyGroupController", "GetAddressGroupList", "開始 : SessionId = " & strSession)
                objRtn = objCmMessageModel.GetAddressGroupList(strTerminalId, strSession, addressGroupClass, includeDel)
            Catch ex As System.Exception
                objLogFileManager.WriteLog(strTerminalId, WebFunction.LogFileFunction.LogType.ERR, "MyGroupController", "GetAddressGroupList", ex.ToString)
            Finally
                objLogFileManager.WriteLog(strTerminalId, WebFunction.LogFileFunction.LogType.DEBUG, "MyGroupController", "GetAddressGroupList", "終了")
                If Not objLogFileManager Is Nothing Then objLogFileManager = Nothing
                If Not objCommonFunction Is Nothing Then objCommonFunction = Nothing
                If Not objCmMessageModel Is Nothing Then objCmMessageModel = Nothing
            End Try

            Return Json(objRtn)
        End Function

        ''' <summary>アドレス管理グループ情報一覧を取得する</summary>
        ''' <param name="addressGroupId">[I]アドレス管理グループID</param>
        ''' <returns>アドレス管理グループ情報一覧</returns>
        Function GetAddressGroupDetailList(addressGroupId As String) As ActionResult

            ' The entries of one group are looked up by addressGroupId; as in GetAddressGroupList,
            ' a caught exception leaves objRtn Nothing, and the client receives JSON null.
            Dim objLogFileManager As New WebFunction.LogFileFunction
            Dim objCommonFunction As New WebFunction.CommonFunction(Me)
            Dim objCmMessageModel As CmMessageModel
            Dim strSession As String = objCommonFunction.SessionId
            Dim strTerminalId As String = objCommonFunction.TerminalId
            Dim objRtn As List(Of AddressGroupDetailResultModel) = Nothing

            objCmMessageModel = New CmMessageModel
            Try
                objLogFileManager.WriteLog(strTerminalId, WebFunction.LogFileFunction.LogType.DEBUG, "MyGroupController", "GetAddressGroupDetailList", "開始 : SessionId = " & strSession)
                objRtn = objCmMessageModel.GetAddressGroupDetailList(strTerminalId, strSession, addressGroupId)
            Catch ex As System.Exception
                objLogFileManager.WriteLog(strTerminalId, WebFunction.LogFileFunction.LogType.ERR, "MyGroupController", "GetAddressGroupDetailList", ex.ToString)
            Finally
                objLogFileManager.WriteLog(strTerminalId, WebFunction.LogFileFunction.LogType.DEBUG, "MyGroupController", "GetAddressGroupDetailList", "終了")
                If Not objLogFileManager Is Nothing Then objLogFileManager = Nothing
                If Not objCommonFunction Is Nothing Then objCommonFunction = Nothing
                If Not objCmMessageModel Is Nothing Then objCmMessageModel = Nothing
            End Try

            Return Json(objRtn)
        End Function

    End Class
End Namespace
