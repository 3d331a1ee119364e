' Load-time startup for the form: it hides the window chrome, starts the shared gobjCommDB object,
' and opens or reuses one database connection. It then hands that connection and gobjCommDB to
' every helper object, and copies server date and XML settings into globals. Next it reads
' company-keyed rows from the gobjSystm and gobjSname objects into lock-date, rounding and flag
' values, and shows or hides the supplier labels. Order matters: start-up and connection come
' first, each lookup refills element 0 of a shared record array, and SubTaxWork_Set runs last.
Partial Public Class CsvImportForm
    Inherits System.Windows.Forms.Form

#Region " Windows フォーム デザイナで生成されたコード "

#End Region

    ''' <summary>
    ''' Runs once on Load, and its steps depend on each other: anything below that reads the
    ''' database needs the connection set up first.
    ''' </summary>
    Private Sub mFrmH0391MH_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim dtmLockDate As DateTime
		Dim dtmLockDateStart As DateTime
		Dim dtmLockDateEnd As DateTime

        gstrVER = "Ver " & MyBase.ProductVersion

        Me.ControlBox = False  '閉じるボタン、最小化ボタンを使用不可にする。
		Me.Text = " "          ' 画面のタイトルを未設定にする
		Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide  ' ｻｲｽﾞｸﾞﾘｯﾌﾟを非表示にする
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D  ' 画面の境界線を設定する

        ' The startup folder is given to gobjCommDB before pfc共通開始 is called.
        gstrAPL_PATH = System.Windows.Forms.Application.StartupPath
        gobjCommDB.mstrPATH = gstrAPL_PATH

        ' End stops the whole process at once, so none of the remaining load code runs after
        ' either failure message.
        If gobjCommDB.pfc共通開始() = False Then
            MsgBox("プログラム開始できませんでした。強制終了いたします。")
            End
        End If

        'コネクション生成
        If mcnnMate.State = ConnectionState.Closed Then
            If gobjCommDB.pfcDBOpen = False Then
                MsgBox("データベースに接続できませんでした。強制終了いたします。")
                End
            End If
            mcnnMate = gobjCommDB.mcnnMate
            mblnDBOpen = True
        Else
            gobjCommDB.mcnnMate = mcnnMate
            mblnDBOpen = False
        End If

        'コネクションをクラスに持っているクラス
        gobjTenpo.mcnnMate = gobjCommDB.mcnnMate
        gobjBumon.mcnnMate = gobjCommDB.mcnnMate
        gobjTanto.mcnnMate = gobjCommDB.mcnnMate
		gobjSiire.mcnnMate = gobjCommDB.mcnnMate

        gobjSystm.mcnnMate = gobjCommDB.mcnnMate
        gobjMaker.mcnnMate = gobjCommDB.mcnnMate
        gobjClass.mcnnMate = gobjCommDB.mcnnMate
        gobjHinban.mcnnMate = gobjCommDB.mcnnMate
        gobjSname.mcnnMate = gobjCommDB.mcnnMate
        gobjSyohn.mcnnMate = gobjCommDB.mcnnMate
        gobjTaxMF.mcnnMate  = gobjCommDB.mcnnMate

        gFrm店舗選択.mcnnMate = gobjCommDB.mcnnMate
        gobjSITZ.mcnnMate = gobjCommDB.mcnnMate

        'オブジェクトを生成する（全てのクラスで行う）
        gobjTenpo.mobjcommDB = gobjCommDB
        gobjBumon.mobjcommDB = gobjCommDB
        gobjTanto.mobjcommDB = gobjCommDB
		gobjSiire.mobjcommDB = gobjCommDB

        gobjSystm.mobjcommDB = gobjCommDB
        gobjMaker.mobjcommDB = gobjCommDB
        gobjClass.mobjcommDB = gobjCommDB
        gobjHinban.mobjcommDB = gobjCommDB
        gobjSname.mobjcommDB = gobjCommDB
        gobjSyohn.mobjcommDB = gobjCommDB
        gobjTaxMF.mobjcommDB  = gobjCommDB

        gFrm店舗選択.gobjcommDB = gobjCommDB
        gobjSITZ.mobjcommDB = gobjCommDB

        'システム日付の取得（データベースサーバーから）
        gobjCommDB.pfcGetSysdate()
        ' Date and time are taken once from the server at load and kept in globals.
        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time

        'ini内容のセット
        gintIni会社 = gobjCommDB.Xml初期設定.Xml会社
        gintIni店舗 = gobjCommDB.Xml初期設定.Xml店舗
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = gobjCommDB.Xml初期設定.Xml端末
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        glngIni担当者 = gobjCommDB.Xml初期設定.Xml担当者
        gintInt複数起動 = gobjCommDB.Xml初期設定.Xml複数起動

        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル

        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
        gintIniCSV_READ_Last = gobjCommDB.Xml初期設定.XmlCSV_READ_Last
        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        gintIniCSV_WRITE_Last = gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last
        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH
        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG
        gintIni端末Level = gobjCommDB.Xml初期設定.Xml端末Level
        gintIni担当Level = gobjCommDB.Xml初期設定.Xml担当Level
        gintIniメンテMode = gobjCommDB.Xml初期設定.XmlメンテMode
        gblnIni実行chk = gobjCommDB.Xml初期設定.Xml実行チェック
        gintIniSuperPassWord = gobjCommDB.Xml初期設定.XmlSuperPassWord
        gintIniPrintNo = gobjCommDB.Xml初期設定.XmlPrintNo
        gintIni検索 = gobjCommDB.Xml初期設定.Xml検索
        gintIni処理店舗 = gobjCommDB.Xml初期設定.Xml処理店舗
        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター
        gintIni週開始曜日 = gobjCommDB.Xml初期設定.Xml週開始曜日
        gintIni下代表示 = gobjCommDB.Xml初期設定.Xml下代表示
        gintIniTotalPage = gobjCommDB.Xml初期設定.XmlTotalPage

        '小数点以下桁数
        mintHasu = 0

        'システム桁数の取得
        With gobjSystm
            ' The record is cleared and only the company key is set on element 0 before the fetch,
            ' which fills that same element.
            .subシステム_Clear_All()
            .mudtSYSTM(0).mintKAISYA = gintIni会社
            If .fncシステム_get = True Then
                'システムロック日
                gintLockDate = .mudtSYSTM(0).mintSIRLOCK

                ' gintLockDate must have at least eight digits (yyyyMMdd) or Substring throws. One
                ' day is added before taking the month, so a mid-month lock date ends on the last
                ' day of its own month. A lock date on a month's last day ends on the last day of
                ' the following month.
                dtmLockDate = DateTime.Parse(CStr(gintLockDate).Substring(0, 4) & "/" & CStr(gintLockDate).Substring(4, 2) & "/" & CStr(gintLockDate).Substring(6, 2))
                dtmLockDateStart = New DateTime(dtmLockDate.AddDays(1).Year, dtmLockDate.AddDays(1).Month, 1)
                dtmLockDateEnd = dtmLockDateStart.AddMonths(1).AddDays(-1)

                gintLockDateEnd = Format(dtmLockDateEnd, "yyyyMMdd")

                'システム端数
                mintHasu = .mudtSYSTM(0).mintHASU
                gintSIDENGYO = .mudtSYSTM(0).mintSIDENGYO
                ' A stored 0 is replaced by 100.
                If gintSIDENGYO = 0 Then
                    gintSIDENGYO = 100
                End If
            End If
        End With

        '固定仕入先フラグの取得
        gintKoteiSiire = 0
        gintMaisaiTax = 0
        With gobjSname
            .mudtSNAME(0).mintKAISYA = gintIni会社
            ' Convert.ToInt32 on a decimal rounds to the nearest integer, with halves going to the
            ' even value.
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 70
            If .fncその他名_get = True Then
                gintKoteiSiire = Convert.ToInt32(.mudtSNAME(0).mdecVALUE1)
                gintMaisaiTax = Convert.ToInt32(.mudtSNAME(0).mdecVALUE2)
            End If
        End With

        '固定仕入先がある場合、初期値表示と隠しテキストにセット
        If gintKoteiSiire = 0 Then
            lblSIIRE.Visible = False
            lblSiireCD.Visible = False
            lblSiireNM.Visible = False
            lblSiireMemo.Visible = False
        Else
            'ラベル、テキストを見えるようにする
            lblSIIRE.Visible = True
            lblSiireCD.Visible = True
            lblSiireNM.Visible = True
            '初期値の表示
            lblSiireCD.Text = Format(gintKoteiSiire, "#0")
            lblSiireNM.Text = ""
            '説明文表示
            lblSiireMemo.Visible = True
            '仕入先マスター名称取得
            With gobjSiire
                'パラメータにセット
                .mintKAISYA = gintIni会社
                .mintCD = gintKoteiSiire

                If .fncSIIRE_Check() = True Then
                    '名称の取得
                    lblSiireNM.Text = .mstrSIIRE_Name
                Else
                End If
            End With
        End If

        'その他名称から締日設定日の相対月を取得
        With gobjSname.mudtSNAME(0)
            .mintKAISYA = gintIni会社
            .mintMAIN = 999
            .mlngSUB = 179

            ' Both default to True. Convert.ToBoolean on a decimal gives False only for zero.
            gblnEnableLockDate_SDate = True
            gblnEnableLockDate_DDate = True
            If gobjSname.fncその他名_get = True Then
                gblnEnableLockDate_SDate = Convert.ToBoolean(gobjSname.mudtSNAME(0).mdecVALUE1)
                gblnEnableLockDate_DDate = Convert.ToBoolean(gobjSname.mudtSNAME(0).mdecVALUE2)
            End If
        End With

        '端数設定
        mintDKEI_Hasu = 0
        mintUKEI_Hasu = 0
		With gobjSname
			.mudtSNAME(0).mintKAISYA = gintIni会社
			.mudtSNAME(0).mintMAIN = 999
			.mudtSNAME(0).mlngSUB = 302
			If .fncその他名_get = True Then
                mintDKEI_Hasu = Convert.ToInt32(.mudtSNAME(0).mdecVALUE1)
				mintUKEI_Hasu = Convert.ToInt32(.mudtSNAME(0).mdecVALUE2)
            End If
		End With

		' Set to 0 with no lookup.
		mintBUDUMI_Hasu = 0

        'システマチック行データをマイナスにするかどうかのフラグ
        gintInsert_Gyo_Type = 0
        With gobjSname
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 157
            If .fncその他名_get = True Then
                gintInsert_Gyo_Type = Convert.ToInt32(.mudtSNAME(0).mdecVALUE1)
            End If
        End With

        'ロック出来店が有るか？0:無 1:有
        gobjSyohn.mintSyohnTenpoLock = 0
        With gobjSname
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 40
            If .fncその他名_get = True Then
                gobjSyohn.mintSyohnTenpoLock = Convert.ToInt32(.mudtSNAME(0).mdecVALUE1)
            End If
        End With

        '消費税率のセット
        SubTaxWork_Set()

    End Sub

End Class
