Imports WebFunction
Imports CacheActiveX
''' <summary>
''' 共通クラス
''' </summary>
Module CommonModule
    ''' <summary>
    ''' 共通定数
    ''' </summary>
    Public Const COMMON_PROFILE As String = "WebCommon.xml"
    ''' <summary>
    ''' デバイス判定定数(Win)
    ''' </summary>
    Public Const DEVICE_WIN As Integer = 1
    ''' <summary>
    ''' デバイス判定定数（Mac)
    ''' </summary>
    Public Const DEVICE_MAC As Integer = 2
    ''' <summary>
    ''' デバイス判定定数(tablet)
    ''' </summary>
    Public Const DEVICE_TABLET As Integer = 3
    ''' <summary>
    ''' デバイス判定定数(smartphone)
    ''' </summary>
    Public Const DEVICE_SMARTPHONE As Integer = 4
    ''' <summary>
    ''' デバイス判定定数(IOSのtablet)
    ''' </summary>
    Public Const DEVICE_IOS_TABLET As Integer = 5
    ''' <summary>
    ''' デバイス判定定数(ISOのsmartphone)
    ''' </summary>
    Public Const DEVICE_IOS_SMARTPHONE As Integer = 6
    ''' <summary>
    ''' 利用者基本情報タグ名:氏名
    ''' </summary>
    Public Const STAFFTAG_FULLNAME As String = "FullName"
    ''' <summary>
    ''' A tag name in the staff basic information, like STAFFTAG_FULLNAME; it names the tag and
    ''' holds no password value.
    ''' </summary>
    Public Const STAFFTAG_PASSWORD As String = "PassWord"
    ''' <summary>
    '''指定されたアクセスキーがロックされていることを表すコードです
    ''' </summary>
    Public Const MSG_LOCK As Integer = 11
    ''' <summary>
    ''' 移送実施登録：入院定数
    ''' </summary>
    Public Const ADMIT_IN As Integer = 1
    ''' <summary>
    ''' 移送実施登録：退院定数
    ''' </summary>
    Public Const ADMIT_OUT As Integer = 2
    ''' <summary>
    ''' 移送実施登録：入退区分定数
    ''' </summary>
    Public Const ADMIT_INOUT As Integer = 3
    ''' <summary>
    ''' 病棟内定数
    ''' </summary>
    Public Const INSIDEHOUSE As Integer = 0
    ''' <summary>
    ''' 病棟外定数
    ''' </summary>
    Public Const OUTSIDEHOUSE As Integer = 1
    ''' <summary>
    ''' 院内定数
    ''' </summary>
    Public Const INOUTSIDEHOUSE As Integer = 2
    ''' <summary>
    ''' 院内定数
    ''' </summary>
    Public Const DIFFERENTIATION As Integer = 3
    ''' <summary>
    ''' 院内定数
    ''' </summary>
    Public Const BRINGINGDRUG As Integer = 4
    ''' <summary>
    '''院外定数
    ''' </summary>
    Public Const OTHERSIDEHOUSE As Integer = 5
    ''' <summary>
    ''' リスト項目か単一か
    ''' </summary>
    Public Const LIST_SELECT_SINGLE As Integer = 0
    ''' <summary>
    ''' リスト項目か複数か
    ''' </summary>
    Public Const LIST_SELECT_MULTI As Integer = 1
    ''' <summary>
    ''' This and the classifier constants above are Integers, while the order type codes below are
    ''' Strings.
    ''' </summary>
    Public Const PRINT_OUTHOSPITALPRESCRIPTION As Integer = 1
#Region "オーダー区分・外来オーダー区分"
    ''' <summary>
    ''' D 来院予約オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_RESERVEOUT As String = "010"
    ''' <summary>
    ''' D 来院指示オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_INSTRUCTION As String = "011"
    ''' <summary>
    ''' D 食事指導オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_MEALGUIDANCE As String = "012"
    ''' <summary>
    ''' D 処方指導オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_PRESCRIPTIONGUIDANCE As String = "013"
    ''' <summary>
    ''' D 在宅医療オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_HOMEMEDICAL As String = "014"
    ''' <summary>
    ''' B 処方オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_PRESCRIPTION As String = "020"
    ''' <summary>
    ''' B 麻薬処方オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_NARCOTICPRESCRIPTION As String = "021"
    ''' <summary>
    ''' B 抗悪性腫 瘍用剤処方オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_ANTITUMORPRESCRIPTION As String = "022"
    ''' <summary>
    ''' B 注射オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_INJECTION As String = "030"
    ''' <summary>
    ''' B 麻薬注射オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_NARCOTICINJECTION As String = "031"
    ''' <summary>
    ''' B 麻酔注射オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_ANESTHETICINJECTION As String = "032"
    ''' <summary>
    ''' B 自己注射オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_SELFINJECTION As String = "033"
    ''' <summary>
    ''' D 緩和注射オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_LAXITYINJECTION As String = "034"
    ''' <summary>
    ''' C 器材オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_EQUIPMENT As String = "040"
    ''' <summary>
    ''' C 処置オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_TREATEMENT As String = "041"
    ''' <summary>
    '''輸血オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_TRANSFUSION As String = "042"
    ''' <summary>
    ''' C 輸血検査
    ''' </summary>
    Public Const ORDERTYPE_TRANSFUSIONTEST As String = "043"
    ''' <summary>
    ''' C 交叉適合試験（ｸﾛｽﾏｯﾁ）オーダーオーダー区分
    ''' </summary>
    Public Const ORDERTYPE_CROSSMATCH As String = "044"
    ''' <summary>
    ''' C 自己血オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_SELFBLOOD As String = "045"
    ''' <summary>
    ''' C 末梢血幹細胞オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_PERIPHERALSTEMCELL As String = "046"
    ''' <summary>
    ''' C 透析オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_DIALYSIS As String = "047"
    ''' <summary>
    ''' A 歯科治療オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_TOOTHTREATEMENT As String = "048"
    ''' <summary>
    ''' A アルブミン溶液オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_ALBUMIN As String = "049"
    ''' <summary>
    ''' A HLAタイピング検査（ドナー）オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_HLATYPINGTESTDONOR As String = "140"
    ''' <summary>
    ''' A HLAタイピング検査（レシピエント）オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_HLATYPINGTESTRECIPIENT As String = "141"
    ''' <summary>
    ''' A 骨バンク（移送手続き）オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_BONEBANKTRANS As String = "142"
    ''' <summary>
    ''' A 骨バンク（採取依頼）オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_BONEBANKCOLLECT As String = "145"
    ''' <summary>
    ''' A 血管灌流オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_HEMOPERFUSIO As String = "147"
    ''' <summary>
    ''' E 手術オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_OPERATION As String = "051"
    ''' <summary>
    '''麻酔オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_ANESTHESIA As String = "054"
    ''' <summary>
    ''' I 検体検査オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_LABORATORYTEST As String = "060"
    ''' <summary>
    ''' H 生理機能検査オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_PHYSIOLOGICALTEST As String = "061"
    ''' <summary>
    ''' H 生理機能検査（検査依頼）オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_PHYSIOLOGICALDEPTEST As String = "062"
    ''' <summary>
    ''' I 細菌検査オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_BACTERIALTEST As String = "063"
    ''' <summary>
    ''' I 病理学的検査オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_DIAGNOSTICSPECIMEN As String = "064"
    ''' <summary>
    ''' I 産科婦人科検体検査オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_OBSTETRICSGYNECOLOGY As String = "065"
    ''' <summary>
    ''' I 外部委託検査オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_SUBCONTRACTORTEST As String = "066"
    ''' <summary>
    '''救・急検体検査オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_EmergencyTest As String = "067"
    ''' <summary>
    ''' I 内部委託検査オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_AUTOLOGOUSTEST As String = "068"
    ''' <summary>
    ''' I 血中濃度測定オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_BLOODLEVELTEST As String = "069"
    ''' <summary>
    ''' H 内視鏡オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_ENDOSCOPE As String = "160"
    ''' <summary>
    ''' H 病理組織診断オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_PATHOLOGICALTEST As String = "161"
    ''' <summary>
    ''' H 負荷試験オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_LOADINGTEST As String = "162"
    ''' <summary>
    ''' H 内視鏡検査オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_ENDOSCOPEDEP As String = "163"
    ''' <summary>
    ''' H 針刺し事故検査オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_NEEDLESTICKINJURY As String = "164"
    ''' <summary>
    ''' H 病理組織診断（検査依頼）オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_PATHOLOGICALTESTDEP As String = "165"
    ''' <summary>
    ''' H 超音波（検査依頼）オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_ULTRASONICDEP As String = "166"
    ''' <summary>
    ''' F 一般撮影オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_XRAY As String = "071"
    ''' <summary>
    ''' F 造影剤使用撮影オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_XRAYCONTRAST As String = "072"
    ''' <summary>
    '''CT撮影オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_CTSCAN As String = "073"
    ''' <summary>
    ''' F MRI撮影オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_MRI As String = "074"
    ''' <summary>
    ''' F RI撮影オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_RADIOISOTOPE As String = "075"
    ''' <summary>
    ''' F 超音波検査オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_ULTRASOUND As String = "076"
    ''' <summary>
    ''' G 血管造影オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_ANGIOGRAPHY As String = "077"
    ''' <summary>
    ''' G カテーテルオーダー区分
    ''' </summary>
    Public Const ORDERTYPE_CATHETER As String = "078"
    ''' <summary>
    ''' G 放射線治療オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_RADIOTHERAPY As String = "079"
    ''' <summary>
    ''' F 一般撮影（検査依頼）オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_XRAYRESERVE As String = "171"
    ''' <summary>
    ''' F PET検査オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_PET As String = "172"
    ''' <summary>
    ''' F PIC検査オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_PIC As String = "173"
    ''' <summary>
    ''' F ERCP検査オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_ERCT As String = "174"
    ''' <summary>
    ''' F 一般CT検査オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_GENERALCT As String = "175"
    ''' <summary>
    ''' F 一般MRI検査オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_GENERALMRI As String = "176"
    ''' <summary>
    ''' F 放射線治療（ＣＴ玩具）オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_RADIOTHERAPYCT As String = "177"
    ''' <summary>
    ''' F 放射線検査（X線診断（ポータブル））オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_XRAYPORTABLE As String = "178"
    ''' <summary>
    ''' F 放射線検査（X線診断（１回毎））オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_ERXRAY As String = "179"
    ''' <summary>
    ''' F 造影X線診断撮影オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_RADIOTHERAPYXRAY As String = "271"
    ''' <summary>
    ''' F 造影剤使用撮影(ポータブル)オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_XRAYCONTRASTPORTABLE As String = "272"
    ''' <summary>
    ''' F 造影剤使用オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_XRAYCONTRASTOPE As String = "273"
    ''' <summary>
    ''' F 造影剤使用撮影オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_XRAYCONTRASTER As String = "274"
    ''' <summary>
    ''' L リハビリテーションオーダー区分
    ''' </summary>
    Public Const ORDERTYPE_REHABILITATION As String = "081"
    ''' <summary>
    ''' J 移送オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_MIGRATION As String = "091"
    ''' <summary>
    ''' B 給食オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_FEED As String = "092"
    ''' <summary>
    '''カレンダーオーダー区分
    ''' </summary>
    Public Const ORDERTYPE_MOVESCHEDULE As String = "093"
    ''' <summary>
    ''' B 中止給食オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_OUTFEED As String = "097"
    ''' <summary>
    ''' 医師タスクオーダー区分
    ''' </summary>
    Public Const ORDERTYPE_DOCTORTASK As String = "191"
    ''' <summary>
    ''' 看護師タスクオーダー区分
    ''' </summary>
    Public Const ORDERTYPE_NURCETASK As String = "192"
    ''' <summary>
    ''' Order type codes are Strings: leading zeros count, so "020" and "20" differ and a numeric
    ''' conversion would lose them. The codes are grouped by kind, not listed in numeric order, for
    ''' example "051" follows "147".
    ''' </summary>
    Public Const ORDERTYPE_TEAMMEDICALCARE As String = "193"
    ''' <summary>
    ''' オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_COUNSELING As String = "291"
    ''' <summary>
    ''' B　脂質検査(健診)オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_PHYSICALTEST As String = "292"
    ''' <summary>
    ''' H　眼科(健診)オーダー区分
    ''' </summary>
    Public Const ORDERTYPE_OPHTHALMOLOGY As String = "293"
#End Region
#Region "オーダーサブ区分"
    ''' <summary>
    ''' 入院
    ''' </summary>
    Public Const ORDERSUBTYPE_ADMISSION As String = "1"
    ''' <summary>
    ''' 退院
    ''' </summary>
    Public Const ORDERSUBTYPE_DISCHARGE As String = "2"
    ''' <summary>
    ''' 転科
    ''' </summary>
    Public Const ORDERSUBTYPE_DEPARTMENT As String = "3"
    ''' <summary>
    ''' 転室
    ''' </summary>
    Public Const ORDERSUBTYPE_WARDROOM As String = "4"
    ''' <summary>
    ''' 外出
    ''' </summary>
    Public Const ORDERSUBTYPE_OUTING As String = "5"
    ''' <summary>
    ''' 帰院
    ''' </summary>
    Public Const ORDERSUBTYPE_BACK As String = "6"
    ''' <summary>
    ''' 仮入院
    ''' </summary>
    Public Const ORDERSUBTYPE_PREPAREDE As String = "7"
#End Region
#Region "区分"
    ''' <summary>
    ''' 施行区分
    ''' </summary>
    Public Const POSTCLASS_ENFORCEMENT As String = "1"
    ''' <summary>
    ''' 担当科区分
    ''' </summary>
    Public Const POSTCLASS_DEPARTMENT As String = "2"
    ''' <summary>
    ''' 病棟区分
    ''' </summary>
    Public Const POSTCLASS_WARD As String = "3"
    ''' <summary>
    ''' 検査部位区分
    ''' </summary>
    Public Const POSTCLASS_INCIDENT As String = "4"
    ''' <summary>
    ''' ポジション区分
    ''' </summary>
    Public Const POSTCLASS_POSITION As String = "5"
#End Region
#Region "処方　薬剤判定システム区分"
    ''' <summary>
    ''' ディックス
    ''' </summary>
    Public Const DrugJudgeSystemDics As String = "1"
    ''' <summary>
    ''' プレフォーラム
    ''' </summary>
    Public Const DrugJudgeSystemPreforum As String = "2"
    ''' <summary>
    ''' ソラ
    ''' </summary>
    Public Const DrugJudgeSystemSORA As String = "3"
    ''' <summary>
    ''' 東芝
    ''' </summary>
    Public Const DrugJudgeSystemTosho As String = "4"
#End Region
#Region "概要区分"
    ''' <summary>
    ''' 医師オーダー
    ''' </summary>
    Public Const OVERVIEW_TYPE_DOCTORORDER As String = "1"
    ''' <summary>
    ''' 注射オーダー
    ''' </summary>
    Public Const OVERVIEW_TYPE_INJECTORDER As String = "2"
    ''' <summary>
    ''' 注射実施
    ''' </summary>
    Public Const OVERVIEW_TYPE_INJECTDETAIL As String = "3"
    ''' <summary>
    ''' 医師タスク
    ''' </summary>
    Public Const OVERVIEW_TYPE_DOCTORTASK As String = "4"
    ''' <summary>
    '''看護師タスク
    ''' </summary>
    Public Const OVERVIEW_TYPE_NURSETASK As String = "5"
    ''' <summary>
    '''移動
    ''' </summary>
    Public Const OVERVIEW_TYPE_MOVESHEET As String = "6"
    ''' <summary>
    ''' 文書
    ''' </summary>
    Public Const OVERVIEW_TYPE_DOCUMNET As String = "7"
    ''' <summary>
    ''' フローシート
    ''' </summary>
    Public Const OVERVIEW_TYPE_FLOWSHEET As String = "8"
    ''' <summary>
    '''イベント
    ''' </summary>
    Public Const OVERVIEW_TYPE_OUTCOME As String = "9"
    ''' <summary>
    '''バイタルグラフ
    ''' </summary>
    Public Const OVERVIEW_TYPE_VITALGRAPH As String = "10"
    ''' <summary>
    ''' グラフ
    ''' </summary>
    Public Const OVERVIEW_TYPE_GENERALGRAPH As String = "11"
    ''' <summary>
    ''' 医用グラフ
    ''' </summary>
    Public Const OVERVIEW_TYPE_DRUGGRAPH As String = "12"
    ''' <summary>
    '''医師記録
    ''' </summary>
    Public Const OVERVIEW_TYPE_DOCSHEET As String = "13"
    ''' <summary>
    ''' DPC
    ''' </summary>
    Public Const OVERVIEW_TYPE_DPCSHEET As String = "14"
    ''' <summary>
    '''経過記録
    ''' </summary>
    Public Const OVERVIEW_TYPE_PROGRESSRECORD As String = "17"
    ''' <summary>
    ''' BS表
    ''' </summary>
    Public Const OVERVIEW_TYPE_BALANCESHEET As String = "19"
    ''' <summary>
    '''波形図シート
    ''' </summary>
    Public Const OVERVIEW_TYPE_WAVEPICTURESHEET As String = "20"
    ''' <summary>
    ''' クリティカルパス
    ''' </summary>
    Public Const OVERVIEW_TYPE_CLINICALPATH As String = "21"
    ''' <summary>
    ''' 日時未定
    ''' </summary>
    Public Const OVERVIEW_TYPE_UNDECIDEDDATE As String = "99"
#End Region
    ''' <summary>
    ''' ステータス色情報CSSのURL取得
    ''' </summary>
    ''' <returns>
    ''' CSSのURL（成功時）
    ''' ""　（失敗時）
    ''' </returns>
    Public Function GetStatusColor(piQval As String, piQData As String, piPrjName As String) As String
        ' rtn first holds the settings key and is then replaced by the stylesheet URL built from
        ' that key.
        Dim rtn As String
        Dim terminalId As String = ""
        Dim loginSid As String = ""
        Dim comModel As New CommonModel
        Dim codes As New Hashtable
        Dim logFunction As New LogFileFunction
        ' An empty piQval skips decryption and leaves both ids empty, which leads to the dummy ids
        ' below.
        If piQval <> "" Then
            '暗号化された端末識別ID、ログイン識別IDを復号化して取得する
            codes = comModel.GetDcryptQueryString(piQval, piQData)
            ' Hashtable.Item returns Nothing for a missing key. The check below treats that the
            ' same as an empty id.
            terminalId = codes.Item("TerminalId")
            loginSid = codes.Item("LoginSId")
            codes = Nothing
        End If
        '暗号化の複合化ができない場合ダミーを設定
        If terminalId = "" Or terminalId = Nothing Then
            ' Reached when decryption was skipped or gave no terminal id. Only terminalId is
            ' tested, so a decoded terminal id with no login id leaves loginSid empty.
            terminalId = "dummyManGo"
            loginSid = "dummyManGo"
            ' Appends the time as hhmmssffff with a 12-hour clock and no AM/PM. For example,
            ' 14:05:09.1234 gives "dummyManGo0205091234", so the same suffix can come up twice a
            ' day.
            terminalId = terminalId & Now.ToString("hhmmssffff")
            ' Now is read a second time here, so the loginSid suffix can differ from the
            ' terminalId suffix.
            loginSid = loginSid & Now.ToString("hhmmssffff")
        End If
        ' Reads the Cm, Settings, StatusColor, Key setting for a Windows device. An empty return
        ' is treated as not found.
        rtn = comModel.GetEnvironmentSetupData(terminalId, loginSid, "Cm", "Settings", "StatusColor", "Key", DEVICE_WIN)
        comModel = Nothing
        '取得できた場合、CSSのURLを返す
        If rtn <> "" Then
            ' For example, a key of "01" gives "../../WebCommon/Content/status_color_01.css". The
            ' URL is relative, so it resolves against the location of the page that uses it.
            rtn = "../../WebCommon/Content/status_color_" & rtn & ".css"
        Else
            ' rtn <> "" is also False when rtn is Nothing, so this turns Nothing into "" and
            ' callers always get a String on failure.
            rtn = ""
            ' Logged under terminalId, which may be the dummy id. piPrjName appears only in the
            ' log text, to name the view.
            logFunction.WriteLog(terminalId,
                 LogFileFunction.LogType.ERR,
                 "CommonModule",
                 "GetStatusColor",
                 "環境設定マスタからステータス色情報が取得できません。【ｷｰ情報 Cm,Setting,StatusColor,Key】" &
                 " 対象View：" & piPrjName)
        End If
        logFunction = Nothing
        Return rtn
    End Function
    ''' <summary>
    ''' Gets the "User.Test" class through the cache factory's Static call and returns that object's
    ''' GetProcessID result. obj is an Object, so the call is resolved at run time, and a missing
    ''' method fails only when this runs.
    ''' </summary>
    Public Function GetProcessID(ByRef piCacheFunction As CacheFunction) As String
        Dim obj As Object = Nothing
        obj = piCacheFunction.Factory.Static("User.Test")
        GetProcessID = obj.GetProcessID()
    End Function
    ''' <summary>
    ''' The error of an exception that cut a read short (CommonModel.GetExceptionErrorMessage), as
    ''' LoginCheckResult carries it.
    ''' </summary>
    Public Function ExceptionCheckResult(ByVal sessionId As String, ByVal terminalId As String, ByVal ex As Exception) As LoginCheckResultModel
        Dim errorInfo As MessageInfoModel = New CommonModel().GetExceptionErrorMessage(sessionId, terminalId, ex.ToString)
        Return New LoginCheckResultModel With {.ErrorHandle = errorInfo.ErrorHandle, .ErrMsgInfo = errorInfo.ErrMsgInfo}
    End Function
End Module
