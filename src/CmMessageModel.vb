' Each public function performs one write against the database session opened by CacheFunction and
' reports success or failure to its caller. They all follow the same order: ConnectCache must
' succeed before TransactionStart, a server class is fetched by name through Factory.Static, one
' method is called on it, and its result decides between TransactionCommit and
' TransactionRollBack. Exceptions are logged through LogFileFunction and turned into the failure
' value. Finally releases the objects before DisConnectCache closes the connection. Functions
' returning String use "0" for failure, and functions returning Integer use 0 for failure and 1
' for success.
Option Explicit On
Imports WebFunction

Partial Public Class CmMessageModel

#Region "データ設定"
	''' <summary>
	''' メッセージ送信データの設定
	''' </summary>
	''' <param name="relativeDateCode">相対日付コード</param>
	''' <param name="relativeDate">相対日付</param>
	Public Function SetMessageSendData(ByVal terminalId As String, ByVal sessionId As String, ByVal messageNo As String, ByVal patientId As String, _
																		 ByVal importance As String, ByVal subject As String, ByVal bodyText As String, ByVal relativeDateCode As String, _
																		 ByVal relativeDate As String, ByVal readRequestFlg As String, ByVal addressInfo As String, ByVal processInfo As String, ByVal inputUserId As String, _
																		 ByVal draftFlg As String, ByVal limitStartDate As String) As String

		' Starts at the failure value "0". A failed connection returns it unchanged, and only a
		' SetData result can replace it.
		Dim response As String = "0"
		Dim factory As New CacheFunction()
		Dim objSyslist As CacheActiveX.Syslist
		' ソケット通信
		If (Not factory.ConnectCache(sessionId, terminalId, True)) Then
			' A failed connection returns "0" before any transaction, log entry or disconnect, so
			' the caller gets the same value as for a rejected save.
			Return response
		End If
		'ログ出力クラス
		Dim logWriter As New LogFileFunction()
		Dim ins As Object
		Try
			' Everything up to the commit or rollback below runs in this one transaction,
			' including the relative-date lookup.
			factory.Factory.TransactionStart()

			' The date is recomputed only when the code is non-empty and numerically nonzero. For
			' example, "" or "0" keeps relativeDate as passed, while "3" replaces it with
			' GetCalculationDate's result. Non-numeric text makes CDbl throw, which reaches the
			' Catch: rollback, log, "0".
			If ((relativeDateCode.Length > 0) AndAlso (CDbl(relativeDateCode) <> 0)) Then
				ins = factory.Factory.Static("MstC.RelativeDate")
				relativeDate = ins.GetCalculationDate(relativeDateCode, relativeDate, "")
				' Released at once because ins is reused for the send-data class below, and
				' Finally releases only the object ins holds last.
				factory.ReleaseObject(ins)
			End If

			' Syslist entries are positional, so the order of Add calls is the field layout
			' SetData receives. Inserting or reordering an entry shifts every later field. Slots
			' 10, 11 and 14–17 are sent empty so that limitStartDate still lands in slot 18.
			objSyslist = New CacheActiveX.Syslist
			objSyslist.Add(messageNo)			'01.メッセージ管理番号
			objSyslist.Add(patientId)			'02.患者ＩＤ
			objSyslist.Add(importance)		'03.重要度
			objSyslist.Add(subject)				'04.件名
			objSyslist.Add(bodyText)			'05.本文
			objSyslist.Add(relativeDate)	'06.期限日時
			objSyslist.Add(readRequestFlg)			'07.既読確認フラグ
			objSyslist.Add(addressInfo)		'08.宛先構成情報
			objSyslist.Add(processInfo)		'09.処理情報
			objSyslist.Add("")						'10.転送元
			objSyslist.Add("")						'11.返信元
			objSyslist.Add(inputUserId)		'12.入力者ID
			objSyslist.Add(draftFlg)		    '13.下書き
			objSyslist.Add("")			        '14.更新日時
			objSyslist.Add("")			        '15.配信日時
			objSyslist.Add("")			        '16.更新者ID
			objSyslist.Add("")			        '17.削除フラグ
			objSyslist.Add(limitStartDate)	'18.期限開始日時

			ins = factory.Factory.Static("Cm.MessageSendData")
			' SetData returns a string that is handed back to the caller unchanged when it is not
			' "0".
			response = ins.SetData(sessionId, objSyslist)

			'処理成功分だけコミットする
			If (response <> "0") Then
				factory.Factory.TransactionCommit()
			Else
				factory.Factory.TransactionRollBack()
			End If
		Catch objException As Exception
			factory.Factory.TransactionRollBack()
			' Records the terminal, fixed class and method names, and the full exception text,
			' then the response is forced back to "0".
			logWriter.WriteLog(terminalId, LogFileFunction.LogType.ERR, "CmMessageModel", "SetMessageSendData", objException.ToString)
			response = "0"
		Finally
			' Runs on both success and exception, so the list and class object are released before
			' the connection is closed.
			factory.ReleaseObject(objSyslist)
			factory.ReleaseObject(ins)
		End Try
		'DBとの接続を解除する
		factory.DisConnectCache(terminalId)
		logWriter = Nothing
		factory = Nothing

		Return response

	End Function

	''' <summary>
	''' メッセージ受信データの設定
	''' </summary>
	Public Function SetMessageReceiveData(ByVal terminalId As String, ByVal sessionId As String, ByVal messageNo As String, _
																				ByVal addressGroupClass As Integer, ByVal addressGroupId As String, ByVal addressGroupName As String, ByVal addressId As String) As Integer
		' Starts at 1 but is always overwritten, by 0 on a failed connection, by SetData's result,
		' or by 0 on an exception.
		Dim response As Integer = 1
		Dim factory As New CacheFunction()
		Dim objSyslist As CacheActiveX.Syslist
		' ソケット通信
		If (Not factory.ConnectCache(sessionId, terminalId, True)) Then
			response = 0
			Return response
		End If
		'ログ出力クラス
		Dim logWriter As New LogFileFunction()
		Dim ins As Object
		Try
			factory.Factory.TransactionStart()

			' As in SetMessageSendData, the list is a Syslist. Here it holds five
			' positional entries in the commented order.
			objSyslist = New CacheActiveX.Syslist
			objSyslist.Add(messageNo)			                    '01.メッセージ管理番号
			' The integer class is sent as text, matching the other entries, which are all
			' strings.
			objSyslist.Add(addressGroupClass.ToString)	        '02.宛先区分
			objSyslist.Add(addressGroupId)			                '03.宛先グループID
			objSyslist.Add(addressGroupName)		                '04.宛先グループ名
			objSyslist.Add(addressId)					                  '05.宛先ID

			ins = factory.Factory.Static("Cm.MessageReceiveData")
			' Only a result of exactly 1 commits. For example, 2 or -1 rolls back but is still
			' returned to the caller as is.
			response = ins.SetData(sessionId, objSyslist)

			'処理成功分だけコミットする
			If (response = 1) Then
				factory.Factory.TransactionCommit()
			Else
				factory.Factory.TransactionRollBack()
			End If
		Catch objException As Exception
			factory.Factory.TransactionRollBack()
			logWriter.WriteLog(terminalId, LogFileFunction.LogType.ERR, "CmMessageModel", "SetMessageReceiveData", objException.ToString)
			response = 0
		Finally
			factory.ReleaseObject(objSyslist)
			factory.ReleaseObject(ins)
		End Try
		'DBとの接続を解除する
		factory.DisConnectCache(terminalId)
		logWriter = Nothing
		factory = Nothing

		Return response

	End Function

	''' <summary>
	''' メッセージ処理データの設定
	''' </summary>
	Public Function SetMessageProcessData(ByVal terminalId As String, ByVal sessionId As String, ByVal messageNo As String, _
																				ByVal processSeq As Integer, ByVal activityType As Integer, _
																				ByVal medicalDataType As String, ByVal derivationClass As Integer, ByVal derivationKey As String) As Integer
		' Same connect, transaction, commit-on-1 and release pattern as SetMessageReceiveData,
		' with a six-entry list.
		Dim response As Integer = 1
		Dim factory As New CacheFunction()
		Dim objSyslist As CacheActiveX.Syslist
		' ソケット通信
		If (Not factory.ConnectCache(sessionId, terminalId, True)) Then
			response = 0
			Return response
		End If
		'ログ出力クラス
		Dim logWriter As New LogFileFunction()
		Dim ins As Object
		Try
			factory.Factory.TransactionStart()

			objSyslist = New CacheActiveX.Syslist
			objSyslist.Add(messageNo)			                      '01.メッセージ管理番号
			' The three Integer parameters are sent as text in slots 2, 3 and 5.
			objSyslist.Add(processSeq.ToString)	              '02.処理順序
			objSyslist.Add(activityType.ToString)			          '03.処理アクティビティ種別
			objSyslist.Add(medicalDataType)		                '04.診療データ種別
			objSyslist.Add(derivationClass.ToString)					  '05.導出データ種別
			objSyslist.Add(derivationKey)					              '06.導出キー

			ins = factory.Factory.Static("Cm.MessageProcessData")
			' As with receive data, any result other than 1 rolls back and is returned unchanged.
			response = ins.SetData(sessionId, objSyslist)

			'処理成功分だけコミットする
			If (response = 1) Then
				factory.Factory.TransactionCommit()
			Else
				factory.Factory.TransactionRollBack()
			End If
		Catch objException As Exception
			factory.Factory.TransactionRollBack()
			logWriter.WriteLog(terminalId, LogFileFunction.LogType.ERR, "CmMessageModel", "SetMessageProcessData", objException.ToString)
			response = 0
		Finally
			factory.ReleaseObject(objSyslist)
			factory.ReleaseObject(ins)
		End Try
		'DBとの接続を解除する
		factory.DisConnectCache(terminalId)
		logWriter = Nothing
		factory = Nothing

		Return response
	End Function

	''' <summary>
	''' 発信・下書更新（メッセージワーク）
	''' </summary>
	''' <param name="relativeDateCode">相対日付コード</param>
	''' <param name="relativeDate">相対日付</param>
	Public Function SetWkMessageSendData(ByVal terminalId As String, ByVal sessionId As String, ByVal messageNo As String, ByVal patientId As String, _
																			 ByVal importance As String, ByVal subject As String, ByVal bodyText As String, ByVal relativeDateCode As String, _
																			 ByVal relativeDate As String, ByVal readRequestFlg As String, ByVal addressInfo As String, ByVal processInfo As String, _
																			 ByVal departmentCode As String, ByVal enforcedInfoUserId As String) As String

		' Same string convention as SetMessageSendData: "0" means failure, and any other SetData
		' result is passed through.
		Dim response As String = "0"
		Dim factory As New CacheFunction()
		Dim objSyslist As CacheActiveX.Syslist = Nothing
		' Both start as Nothing, so Finally can release them even if an exception occurs before
		' they are assigned.
		Dim ins As Object = Nothing
		' ソケット通信
		If (Not factory.ConnectCache(sessionId, terminalId, True)) Then
			Return response
		End If
		'ログ出力クラス
		Dim logWriter As New LogFileFunction()
		Try
			factory.Factory.TransactionStart()

			' As in SetMessageSendData, a relative date code replaces relativeDate with the computed date.
			If ((relativeDateCode.Length > 0) AndAlso (CDbl(relativeDateCode) <> 0)) Then
				ins = factory.Factory.Static("MstC.RelativeDate")
				relativeDate = ins.GetCalculationDate(relativeDateCode, relativeDate, "")
				factory.ReleaseObject(ins)
			End If

			' An eleven-entry layout for the work class. Slots 10 and 11 carry departmentCode and
			' enforcedInfoUserId, where the Cm list has empty entries, and there are no slots
			' beyond 11.
			objSyslist = New CacheActiveX.Syslist
			objSyslist.Add(messageNo)			'01.メッセージ管理番号
			objSyslist.Add(patientId)			'02.患者ＩＤ
			objSyslist.Add(importance)		'03.重要度
			objSyslist.Add(subject)				'04.件名
			objSyslist.Add(bodyText)			'05.本文
			objSyslist.Add(relativeDate)	'06.期限日時
			objSyslist.Add(readRequestFlg)	'07.既読確認フラグ
			objSyslist.Add(addressInfo)		'08.宛先構成情報
			objSyslist.Add(processInfo)		'09.処理情報
			objSyslist.Add(departmentCode)	'10.診療科コード
			objSyslist.Add(enforcedInfoUserId)	'11.実施者ID

			' Writes through the "Wk" work class rather than "Cm.MessageSendData". Otherwise the
			' flow matches SetMessageSendData, including commit on any non-"0" result.
			ins = factory.Factory.Static("Wk.MessageSendData")
			response = ins.SetData(sessionId, objSyslist)

			'処理成功分だけコミットする
			If (response <> "0") Then
				factory.Factory.TransactionCommit()
			Else
				factory.Factory.TransactionRollBack()
			End If
		Catch objException As Exception
			factory.Factory.TransactionRollBack()
			logWriter.WriteLog(terminalId, LogFileFunction.LogType.ERR, "CmMessageModel", "SetWkMessageSendData", objException.ToString)
			response = "0"
		Finally
			factory.ReleaseObject(objSyslist)
			factory.ReleaseObject(ins)
		End Try
		'DBとの接続を解除する
		factory.DisConnectCache(terminalId)
		logWriter = Nothing
		factory = Nothing

		Return response

	End Function

#End Region

#Region "データ更新"

	''' <summary>
	''' メッセージ送信データの削除フラグを更新する
	''' </summary>
	Public Function DeleteMessageSendData(ByVal terminalId As String, ByVal sessionId As String, ByVal messageNo As String) As Integer
		' Marks a sent message deleted by setting its delete flag rather than removing the row. No
		' Syslist is built, so Finally releases only ins.
		Dim response As Integer = 1
		Dim factory As New CacheFunction()
		If (Not factory.ConnectCache(sessionId, terminalId, True)) Then
			response = 0
			Return response
		End If
		'ログ出力クラス
		Dim logWriter As New LogFileFunction()
		Dim ins As Object
		Try
			factory.Factory.TransactionStart()

			ins = factory.Factory.Static("Cm.MessageSendData")
			' The flag value 1 is fixed here. UpdateDelFlg further down lets the caller choose the
			' value but targets receive data instead.
			response = ins.UpdateDelFlg(sessionId, messageNo, 1)

			'処理成功分だけコミットする
			If (response = 1) Then
				factory.Factory.TransactionCommit()
			Else
				factory.Factory.TransactionRollBack()
			End If
		Catch objException As Exception
			factory.Factory.TransactionRollBack()
			logWriter.WriteLog(terminalId, LogFileFunction.LogType.ERR, "CmMessageModel", "DeleteMessageSendData", objException.ToString)
			response = 0
		Finally
			factory.ReleaseObject(ins)
		End Try
		'DBとの接続を解除する
		factory.DisConnectCache(terminalId)
		logWriter = Nothing
		factory = Nothing

		Return response
	End Function

	''' <summary>
	''' メッセージワーク物理削除
	''' </summary>
	Public Function DeleteWkMessageSendData(ByVal terminalId As String, ByVal sessionId As String, ByVal messageNo As String) As String
		' Returns text, unlike the other delete, because the server result is converted with CStr
		' below.
		Dim response As String = "0"
		Dim factory As New CacheFunction()
		If (Not factory.ConnectCache(sessionId, terminalId, True)) Then
			Return response
		End If
		'ログ出力クラス
		Dim logWriter As New LogFileFunction()
		Dim ins As Object = Nothing
		Try
			factory.Factory.TransactionStart()

			ins = factory.Factory.Static("Wk.MessageSendData")
			' Converting with CStr makes the test below a string comparison. For example, a result
			' of 1 becomes "1" and commits, while 0 becomes "0" and rolls back.
			response = CStr(ins.DeleteData(sessionId, messageNo))

			'処理成功分だけコミットする
			If (response = "1") Then
				factory.Factory.TransactionCommit()
			Else
				factory.Factory.TransactionRollBack()
			End If
		Catch objException As Exception
			factory.Factory.TransactionRollBack()
			logWriter.WriteLog(terminalId, LogFileFunction.LogType.ERR, "CmMessageModel", "DeleteWkMessageSendData", objException.ToString)
			response = "0"
		Finally
			factory.ReleaseObject(ins)
		End Try
		'DBとの接続を解除する
		factory.DisConnectCache(terminalId)
		logWriter = Nothing
		factory = Nothing

		Return response
	End Function

	''' <summary>
	''' 既読フラグを更新する
	''' </summary>
	Public Function UpdateReadFlg(ByVal terminalId As String, ByVal sessionId As String, ByVal messageNo As String, ByVal readFlg As Integer) As Integer
		' Updates the read flag on receive data for the whole message number.
		' UpdateReadFlgByAddressId narrows the same update to one recipient.
		Dim response As Integer = 1
		Dim factory As New CacheFunction()
		If (Not factory.ConnectCache(sessionId, terminalId, True)) Then
			response = 0
			Return response
		End If
		'ログ出力クラス
		Dim logWriter As New LogFileFunction()
		Dim ins As Object
		Try
			factory.Factory.TransactionStart()

			ins = factory.Factory.Static("Cm.MessageReceiveData")
			' readFlg is passed through without any range check in this class. Whether a value is
			' accepted is decided by the result the server method returns.
			response = ins.UpdateReadFlg(sessionId, messageNo, readFlg)

			'処理成功分だけコミットする
			If (response = 1) Then
				factory.Factory.TransactionCommit()
			Else
				factory.Factory.TransactionRollBack()
			End If
		Catch objException As Exception
			factory.Factory.TransactionRollBack()
			logWriter.WriteLog(terminalId, LogFileFunction.LogType.ERR, "CmMessageModel", "UpdateReadFlg", objException.ToString)
			response = 0
		Finally
			factory.ReleaseObject(ins)
		End Try
		'DBとの接続を解除する
		factory.DisConnectCache(terminalId)
		logWriter = Nothing
		factory = Nothing

		Return response
	End Function

	''' <summary>
	''' 既読フラグを更新する(グループメッセージ用)
	''' </summary>
	Public Function UpdateReadFlgByAddressId(ByVal terminalId As String, ByVal sessionId As String, ByVal messageNo As String, _
																					 ByVal addressId As String, ByVal readFlg As Integer) As Integer
		' Same as UpdateReadFlg, with addressId added so that only that recipient's receive row is
		' targeted.
		Dim response As Integer = 1
		Dim factory As New CacheFunction()
		If (Not factory.ConnectCache(sessionId, terminalId, True)) Then
			response = 0
			Return response
		End If
		'ログ出力クラス
		Dim logWriter As New LogFileFunction()
		Dim ins As Object
		Try
			factory.Factory.TransactionStart()

			ins = factory.Factory.Static("Cm.MessageReceiveData")
			' Argument order is session, message number, address ID, flag. Any result other than 1
			' rolls the change back.
			response = ins.UpdateReadFlgByAddressId(sessionId, messageNo, addressId, readFlg)

			'処理成功分だけコミットする
			If (response = 1) Then
				factory.Factory.TransactionCommit()
			Else
				factory.Factory.TransactionRollBack()
			End If
		Catch objException As Exception
			factory.Factory.TransactionRollBack()
			logWriter.WriteLog(terminalId, LogFileFunction.LogType.ERR, "CmMessageModel", "UpdateReadFlgByAddressId", objException.ToString)
			response = 0
		Finally
			factory.ReleaseObject(ins)
		End Try
		'DBとの接続を解除する
		factory.DisConnectCache(terminalId)
		logWriter = Nothing
		factory = Nothing

		Return response
	End Function

	''' <summary>
	''' 削除フラグを更新する
	''' </summary>
	Public Function UpdateDelFlg(ByVal terminalId As String, ByVal sessionId As String, ByVal messageNo As String, ByVal delFlg As Integer) As Integer
		' Sets the receive-side delete flag to the caller's value, through the same commit-on-1
		' transaction pattern.
		Dim response As Integer = 1
		Dim factory As New CacheFunction()
		If (Not factory.ConnectCache(sessionId, terminalId, True)) Then
			response = 0
			Return response
		End If
		'ログ出力クラス
		Dim logWriter As New LogFileFunction()
		Dim ins As Object
		Try
			factory.Factory.TransactionStart()

			ins = factory.Factory.Static("Cm.MessageReceiveData")
			' The receive-data class is used here, so this does not touch the send-data flag that
			' DeleteMessageSendData sets.
			response = ins.UpdateDelFlg(sessionId, messageNo, delFlg)

			'処理成功分だけコミットする
			If (response = 1) Then
				factory.Factory.TransactionCommit()
			Else
				factory.Factory.TransactionRollBack()
			End If
		Catch objException As Exception
			factory.Factory.TransactionRollBack()
			logWriter.WriteLog(terminalId, LogFileFunction.LogType.ERR, "CmMessageModel", "UpdateDelFlg", objException.ToString)
			response = 0
		Finally
			factory.ReleaseObject(ins)
		End Try
		'DBとの接続を解除する
		factory.DisConnectCache(terminalId)
		logWriter = Nothing
		factory = Nothing

		Return response
	End Function

	''' <summary>
	''' 保管フラグを更新する
	''' </summary>
	Public Function UpdateArchiveFlg(ByVal terminalId As String, ByVal sessionId As String, ByVal messageNo As String, ByVal archiveFlg As Integer) As Integer
		' Sets the receive-side archive flag for the message, returning 1 only when the server
		' result is 1 and the commit ran.
		Dim response As Integer = 1
		Dim factory As New CacheFunction()
		If (Not factory.ConnectCache(sessionId, terminalId, True)) Then
			response = 0
			Return response
		End If
		'ログ出力クラス
		Dim logWriter As New LogFileFunction()
		Dim ins As Object
		Try
			factory.Factory.TransactionStart()

			ins = factory.Factory.Static("Cm.MessageReceiveData")
			' archiveFlg is forwarded as given. A failed or exceptional call leaves the stored
			' flag unchanged because of the rollback.
			response = ins.UpdateArchiveFlg(sessionId, messageNo, archiveFlg)

			'処理成功分だけコミットする
			If (response = 1) Then
				factory.Factory.TransactionCommit()
			Else
				factory.Factory.TransactionRollBack()
			End If
		Catch objException As Exception
			factory.Factory.TransactionRollBack()
			logWriter.WriteLog(terminalId, LogFileFunction.LogType.ERR, "CmMessageModel", "UpdateArchiveFlg", objException.ToString)
			response = 0
		Finally
			factory.ReleaseObject(ins)
		End Try
		'DBとの接続を解除する
		factory.DisConnectCache(terminalId)
		logWriter = Nothing
		factory = Nothing

		Return response
	End Function

	''' <summary>
	''' 返信フラグを更新する
	''' </summary>
	Public Function UpdateReplyFlg(ByVal terminalId As String, ByVal sessionId As String, ByVal messageNo As String, ByVal replyFlg As Integer) As Integer
		' Sets the receive-side reply flag, following the same connect, transaction, release and
		' disconnect order as the other updates.
		Dim response As Integer = 1
		Dim factory As New CacheFunction()
		If (Not factory.ConnectCache(sessionId, terminalId, True)) Then
			response = 0
			Return response
		End If
		'ログ出力クラス
		Dim logWriter As New LogFileFunction()
		Dim ins As Object
		Try
			factory.Factory.TransactionStart()

			ins = factory.Factory.Static("Cm.MessageReceiveData")
			' Any server result other than 1 is treated as failure and rolled back, but that value
			' is still returned to the caller.
			response = ins.UpdateReplyFlg(sessionId, messageNo, replyFlg)

			'処理成功分だけコミットする
			If (response = 1) Then
				factory.Factory.TransactionCommit()
			Else
				factory.Factory.TransactionRollBack()
			End If
		Catch objException As Exception
			factory.Factory.TransactionRollBack()
			logWriter.WriteLog(terminalId, LogFileFunction.LogType.ERR, "CmMessageModel", "UpdateReplyFlg", objException.ToString)
			response = 0
		Finally
			factory.ReleaseObject(ins)
		End Try
		'DBとの接続を解除する
		factory.DisConnectCache(terminalId)
		logWriter = Nothing
		factory = Nothing

		Return response
	End Function

	''' <summary>
	''' 転送フラグを更新する
	''' </summary>
	Public Function UpdateForwardFlg(ByVal terminalId As String, ByVal sessionId As String, ByVal messageNo As String, ByVal forwardFlg As Integer, ByVal forwardSrcNo As String) As Integer
		' Sets the forward flag together with forwardSrcNo, so that both values are committed or
		' rolled back together in one transaction.
		Dim response As Integer = 1
		Dim factory As New CacheFunction()
		If (Not factory.ConnectCache(sessionId, terminalId, True)) Then
			response = 0
			Return response
		End If
		'ログ出力クラス
		Dim logWriter As New LogFileFunction()
		Dim ins As Object
		Try
			factory.Factory.TransactionStart()

			ins = factory.Factory.Static("Cm.MessageReceiveData")
			' forwardSrcNo is passed as the fourth argument after the flag. Swapping those two
			' arguments would write them into each other's places.
			response = ins.UpdateForwardFlg(sessionId, messageNo, forwardFlg, forwardSrcNo)

			'処理成功分だけコミットする
			If (response = 1) Then
				factory.Factory.TransactionCommit()
			Else
				factory.Factory.TransactionRollBack()
			End If
		Catch objException As Exception
			factory.Factory.TransactionRollBack()
			logWriter.WriteLog(terminalId, LogFileFunction.LogType.ERR, "CmMessageModel", "UpdateForwardFlg", objException.ToString)
			response = 0
		Finally
			' Only ins needs releasing here, since no Syslist is built for flag updates.
			factory.ReleaseObject(ins)
		End Try
		'DBとの接続を解除する
		factory.DisConnectCache(terminalId)
		logWriter = Nothing
		factory = Nothing

		Return response
	End Function

#End Region

End Class
