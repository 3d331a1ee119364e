' Starts the CSV import screen and routes its function keys. When the form is first shown it
' clears item flags, reads the screen definition, builds the read, OK and error file paths, fills
' the header and key bar, deletes the OK file and requires a valid staff code. In auto-run mode it
' then reads, executes and closes. Keys reach CntFP_cntFkey_Down as numbers 1 to 24, and the Fkey
' array holds the enabled state that subFkey_Function pushes back to the bar. Staff entry cycles
' through subTANTO_Get, the picker in subHome_Key_Down and subTANTO_OK, coordinated by
' mblnChk_Cancel and mblnERR_On.
Partial Public Class CsvImportForm
    Inherits Form

    ''' <summary>
    ''' Runs once, on the first display of the form, so every step below happens before the user can
    ''' press a key. The screen definition must be read before the file paths are built, and the key
    ''' bar must be filled before its enabled flags are copied into Fkey.
    ''' </summary>
    Private Sub FrmH0391MH_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Dim I As Integer
        ' Entries 0 to 80 of gobjSyohn.mbln有効 (81 flags) all start as False.
        For I = 0 To 80
            gobjSyohn.mbln有効(I) = False
        Next
        ' Command() returns the process command-line arguments as one string, kept in mstrCommand.
        mstrCommand = Command()
        Call subXml_画面定義_Read()
        ' Each path is folder (strDummy) plus backslash plus name from entries 201, 202 and 203 of
        ' gudt項目Data. The read file uses the name as is, the error file appends .csv, and the OK
        ' file appends an underscore, today's date as eight yyyyMMdd digits and .csv, so each day
        ' writes a separate OK file.
        gstrReadFile = gudt項目Data(201).strDummy + "\" + gudt項目Data(201).strName
        gstrOKFile = gudt項目Data(202).strDummy + "\" + gudt項目Data(202).strName + "_" + Format(Now(), "yyyyMMdd") + ".csv"
        gstrNGFile = gudt項目Data(203).strDummy + "\" + gudt項目Data(203).strName + ".csv"
        CntHP.mcntHP_Init()
        CntFP.mcntFP_Init()

        ' Header slots 0 to 8 hold title, program id, version, then label and value pairs for
        ' store, terminal and staff, each number formatted without leading zeros.
        CntHP.mcntHP_NAME(0) = gHeaderTitle
        CntHP.mcntHP_NAME(1) = gstrPGMID
        CntHP.mcntHP_NAME(2) = gstrVER
        CntHP.mcntHP_NAME(3) = "店舗番号:"
        CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0")
        CntHP.mcntHP_NAME(5) = "端末番号:"
        CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")
        CntHP.mcntHP_NAME(7) = "担当者:"
        CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")
        CntHP.mcntHP_Disp()

        ' Each key slot has an enabled flag, a label, a caption and back and fore colours. Slots
        ' 13, 17 and 21 repeat the labels of 1, 5 and 9 with a trailing space (13 = 12 + 1, 17 =
        ' 12 + 5, 21 = 12 + 9), matching the 1-to-24 numbering that KeyDown produces for F1 to
        ' F24.
        CntFP.mcntFPintF_FUNC(0) = True
        CntFP.mcntFPintF_FUNC(1) = True
        CntFP.mcntFPstrL_NAME(1) = "F1"
        CntFP.mcntFPstrB_NAME(1) = "終了"
        CntFP.mcntFPcolBColor(1) = Color.LightCoral
        CntFP.mcntFPcolFColor(1) = Color.Black

        CntFP.mcntFPintF_FUNC(3) = True
        CntFP.mcntFPstrL_NAME(3) = "F3"
        CntFP.mcntFPstrB_NAME(3) = "中止"
        CntFP.mcntFPcolBColor(3) = Color.LightPink
        CntFP.mcntFPcolFColor(3) = Color.Red

        CntFP.mcntFPintF_FUNC(5) = True
        CntFP.mcntFPstrL_NAME(5) = "F5"
        CntFP.mcntFPstrB_NAME(5) = "ｴﾗｰ表示"
        CntFP.mcntFPcolBColor(5) = gcolBフリー
        CntFP.mcntFPcolFColor(5) = gcolFフリー

        CntFP.mcntFPintF_FUNC(6) = True
        CntFP.mcntFPstrL_NAME(6) = "F6"
        CntFP.mcntFPstrB_NAME(6) = "ｴﾗｰ印字"
        CntFP.mcntFPcolBColor(6) = gcolB新規
        CntFP.mcntFPcolFColor(6) = gcolF新規

        CntFP.mcntFPintF_FUNC(7) = True
        CntFP.mcntFPstrL_NAME(7) = "F7"
        CntFP.mcntFPstrB_NAME(7) = "ｴﾗｰＰＤＦ"
        CntFP.mcntFPcolBColor(7) = gcolB変更
        CntFP.mcntFPcolFColor(7) = gcolF変更

        CntFP.mcntFPintF_FUNC(8) = True
        CntFP.mcntFPstrL_NAME(8) = "F8"
        CntFP.mcntFPstrB_NAME(8) = "ｴﾗｰＣＳＶ"
        CntFP.mcntFPcolBColor(8) = gcolB削除
        CntFP.mcntFPcolFColor(8) = gcolF削除

        CntFP.mcntFPintF_FUNC(9) = True
        CntFP.mcntFPstrL_NAME(9) = "F9"
        CntFP.mcntFPstrB_NAME(9) = "定義確認"
        CntFP.mcntFPcolBColor(9) = gcolB印字
        CntFP.mcntFPcolFColor(9) = gcolF印字

        CntFP.mcntFPintF_FUNC(10) = True
        CntFP.mcntFPstrL_NAME(10) = "F10"
        CntFP.mcntFPstrB_NAME(10) = "読込"
        CntFP.mcntFPcolBColor(10) = Color.LightGray
        CntFP.mcntFPcolFColor(10) = Color.Black

        ' F11 is set up but disabled at start; Case 10 keeps it disabled after a read.
        CntFP.mcntFPintF_FUNC(11) = False
        CntFP.mcntFPstrL_NAME(11) = "F11"
        CntFP.mcntFPstrB_NAME(11) = "検索"
        CntFP.mcntFPcolBColor(11) = Color.LightGray
        CntFP.mcntFPcolFColor(11) = Color.Black

        CntFP.mcntFPintF_FUNC(12) = True
        CntFP.mcntFPstrL_NAME(12) = "F12"
        CntFP.mcntFPstrB_NAME(12) = "実行"
        CntFP.mcntFPcolBColor(12) = Color.WhiteSmoke
        CntFP.mcntFPcolFColor(12) = Color.DarkGreen

        CntFP.mcntFPintF_FUNC(13) = True
        CntFP.mcntFPstrL_NAME(13) = "F1 "
        CntFP.mcntFPstrB_NAME(13) = "担当者"
        CntFP.mcntFPcolBColor(13) = Color.LightGray
        CntFP.mcntFPcolFColor(13) = Color.Black

        CntFP.mcntFPintF_FUNC(21) = True
        CntFP.mcntFPstrL_NAME(21) = "F9 "
        CntFP.mcntFPstrB_NAME(21) = "定義変更"
        CntFP.mcntFPcolBColor(21) = Color.LightPink
        CntFP.mcntFPcolFColor(21) = Color.Red

        CntFP.mcntFPintF_FUNC(17) = True
        CntFP.mcntFPstrL_NAME(17) = "F5 "
        CntFP.mcntFPstrB_NAME(17) = "設定"
        CntFP.mcntFPcolBColor(17) = Color.LightGray
        CntFP.mcntFPcolFColor(17) = Color.Black

        ' Fkey becomes the working copy of slots 1 to 24; later code edits Fkey and calls
        ' subFkey_Function to apply it, so the bar and Fkey stay in step.
        For I = 1 To 24
            Fkey(I) = CntFP.mcntFPintF_FUNC(I)
        Next
        CntFP.cntsubFP_Disp(1)
        Call sub画面初期化()

        ' The OK file is deleted on every start, before any read, and mblnChk_Cancel is cleared so
        ' the staff check below really runs.
        Call SubOK_File_Delete()
        mblnChk_Cancel = False

        ' The first call checks the staff code left in header slot 8. Slot 8 is then refreshed
        ' from glngIni担当者, and the loop repeats the check until that slot holds a positive number.
        ' A code of 0 or an unregistered code keeps the loop going, each pass opening the staff
        ' picker through subTANTO_Get.
        Call subTANTO_Get(False)
        CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")
        Do While CLng(CntHP.mcntHP_NAME(8)) <= 0
            Call subTANTO_Get(False)
        Loop
        CntHP.mcntHP_Disp()

        Call SubDataTable_set()

        ' Insert-row type 1 survives only when items 9 and 10 both have intFlag 1; if either is
        ' not 1 it drops to 0. For example, flags 1 and 0 give type 0.
        If gintInsert_Gyo_Type = 1 Then
            If gudt項目Data(9).intFlag = 1 Then
                If gudt項目Data(10).intFlag = 1 Then
                Else
                    gintInsert_Gyo_Type = 0
                End If
            Else
                gintInsert_Gyo_Type = 0
            End If

        End If

        ' In auto-run mode, execution happens only after a successful read, each failure is
        ' written to the error log under gstrPGMID, and the form closes whatever the outcome,
        ' which also runs the FormClosed cleanup.
        If gblnAutoRun Then
            gobjCommDB.psbログ出力("自動実行開始しました。")

            If Not FncCSV読込処理() Then
                gobjCommDB.psbログ出力ERR_LOG(gstrPGMID, "読込処理失敗しました。")
            Else
                If Not Fnc実行処理() Then
                    gobjCommDB.psbログ出力ERR_LOG(gstrPGMID, "実行処理失敗しました。")
                End If
            End If
            gobjCommDB.psbログ出力("自動実行終了しました。")
            Close()
        End If

    End Sub
    ''' <summary>
    ''' Copies Fkey slots 1 to 24 back to the bar and redraws it in display mode 1.
    ''' </summary>
    Private Sub subFkey_Function()
        Dim intI As Integer
        For intI = 1 To 24
            CntFP.mcntFPintF_FUNC(intI) = Fkey(intI)
        Next
        CntFP.cntsubFP_Disp(1)
    End Sub
    Private Sub subTextBox_Leave(sender As System.Object, e As System.EventArgs)

        mconCONTROL = Me.ActiveControl

    End Sub
    ''' <summary>
    ''' Shift switches the bar to display mode 2 until KeyUp restores mode 1. F1 to F24 are
    ''' consecutive key codes, so e.KeyCode - Keys.F1 + 1 turns F5 into 5, and CntFP then raises
    ''' cntFkey_Down with that number.
    ''' </summary>
    Private Sub FrmH0391MH_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.ShiftKey
                CntFP.cntsubFP_Disp(2)
            Case Keys.F1 To Keys.F24
                CntFP.cntFkey_Down_Chk(e.KeyCode - Keys.F1 + 1)
            Case Keys.Home


        End Select

    End Sub
    Private Sub subFocus実行(intTabIndex As Integer)


    End Sub

    Private Sub FrmH0391MH_KeyUp(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp

        ' Every key-up is marked handled, not only Shift.
        If e.KeyCode = Keys.ShiftKey Then
            CntFP.cntsubFP_Disp(1)
        End If
        e.Handled = True

    End Sub
    Private Sub CntFP_cntFkey_Mouse(e As Boolean, intI As Integer) Handles CntFP.cntFkey_Mouse


    End Sub

    ''' <summary>
    ''' Dispatches a key number from 1 to 24. Numbers with empty cases do nothing.
    ''' </summary>
    Private Sub CntFP_cntFkey_Down(e As Integer) Handles CntFP.cntFkey_Down
        Select Case e
            Case 1
                Me.Close()
            Case 3
                ' Discarding a read releases the files it holds, so that F10 can read them again.
                If gblnRead_File_Lock = True Then
                    Fs_READ.Close()
                    gblnRead_File_Lock = False
                End If
                If gblnOK_File_Lock = True Then
                    Fs_OK.Close()
                    gblnOK_File_Lock = False
                End If
                If gblnNG_File_Lock = True Then
                    Fs_NG.Close()
                    gblnNG_File_Lock = False
                End If
                ' After the files are released, the screen returns to its initial state.
                Call sub画面初期化()
            Case 5
                ' F5 shows the report with print type 1. The message is cleared first so no old
                ' text stays on the bar.
                CntFP.mcntFPstrMsg = ""
                CntFP.cntsubFP_Disp(5)
                Dim frmH0391MH_RPT As New mFrmRptPrint
                gintPrintType = 1
                frmH0391MH_RPT.ShowDialog()
                frmH0391MH_RPT = Nothing
            Case 6

                ' F6 prints with type 2. Message 24 is shown and the bar is refreshed before the
                ' modal dialog, because ShowDialog blocks painting until it closes; message 25
                ' replaces it afterwards.
                Dim frmH0391MH_RPT As New mFrmRptPrint
                gintPrintType = 2
                With gobjCommDB
                    If .FncGET_MSG(24, 24) = True Then
                        CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                CntFP.cntsubFP_Disp(5)
                CntFP.Refresh()
                frmH0391MH_RPT.ShowDialog()
                frmH0391MH_RPT = Nothing

                With gobjCommDB
                    If .FncGET_MSG(25, 25) = True Then
                        CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                CntFP.cntsubFP_Disp(5)


            Case 7
                ' gintPrintType is set to 3 only when the preview actually opens.
                Dim frmH0391MH_RPT As New mFrmRptPrint
                With gobjCommDB
                    If .FncGET_MSG(28, 28) = True Then
                        CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                CntFP.cntsubFP_Disp(5)
                ' The PDF preview opens only when FncPDFFile_Out returns 0.
                If FncPDFFile_Out() = 0 Then
                    gintPrintType = 3
                    frmH0391MH_RPT.ShowDialog()
                    frmH0391MH_RPT = Nothing
                End If
            Case 8
                ' F8 writes the error rows through ExportCsv.
                Call ExportCsv()
            Case 9
                ' F9 opens the definition form read-only, then redraws the bar in mode 1 because
                ' the dialog may have changed what it shows.
                Dim objFrmH0391MH_変更 As New FrmH0391MH_変更
                objFrmH0391MH_変更.gblnRead_only = True
                objFrmH0391MH_変更.ShowDialog()
                objFrmH0391MH_変更 = Nothing
                CntFP.cntsubFP_Disp(1)
            Case 10
                ' F10 reads the CSV. On failure the screen is reset. On success the three counts
                ' are shown and the keys are re-enabled to fit them: F5 to F8 need at least one
                ' OKNG or NG row, F12 needs at least one OK or OKNG row, and F9, F10, F11 and the
                ' shifted keys are locked, so a second read needs F3 first. For example, OK 3,
                ' OKNG 0, NG 0 disables F5 to F8, enables F12 and moves focus there.
                If Not FncCSV読込処理() Then
                    Call sub画面初期化()
                Else
                    OkCountLabel.Text = Format(gintOK_Co, "#0")
                    lblOKNG_Co.Text = Format(gintOKNG_Co, "#0")
                    NgCountLabel.Text = Format(gintNG_Co, "#0")
                    Fkey(1) = True
                    Fkey(3) = True
                    If (gintOKNG_Co + gintNG_Co) = 0 Then
                        Fkey(5) = False
                        Fkey(6) = False
                        Fkey(7) = False
                        Fkey(8) = False
                    Else
                        Fkey(5) = True
                        Fkey(6) = True
                        Fkey(7) = True
                        Fkey(8) = True
                    End If
                    Fkey(10) = False
                    Fkey(9) = False
                    Fkey(11) = False
                    If (gintOK_Co + gintOKNG_Co) = 0 Then
                        Fkey(12) = False
                    Else
                        Fkey(12) = True
                    End If
                    Fkey(13) = False
                    Fkey(21) = False
                    Fkey(17) = False
                    Call subFkey_Function()
                    CntFP.cntsubFP_Focus(12)
                End If
            Case 11
                ' F11 lets the user choose a file. The chosen name goes both into the text box and
                ' into gstrReadFile, replacing the path built at startup.
                If Not FncCSV検索処理() Then
                    Call sub画面初期化()
                Else
                    txtRead_File.Text = gstrCSV_File_Name
                    gstrReadFile = gstrCSV_File_Name
                End If
            Case 12
                ' The Boolean result of Fnc実行処理 is not used here.
                Call Fnc実行処理()
            Case 13
                ' Shift+F1 sets the cancel flag before opening the staff picker, so any
                ' subTANTO_Get reached from the picker skips its check until the flag is cleared.
                mblnChk_Cancel = True
                Call subHome_Key_Down(0)
            Case 14
            Case 15
            Case 16
            Case 17
                ' Shift+F5 opens the settings dialog and then redraws the bar in mode 1.
                Dim objFrmH0391MH_設定 As New FrmH0391MH_設定

                objFrmH0391MH_設定.ShowDialog()
                objFrmH0391MH_設定 = Nothing
                CntFP.cntsubFP_Disp(1)
            Case 18
            Case 19
            Case 20
            Case 21
                ' Shift+F9 copies every field of the current mXml画面定義 into the editor before
                ' showing it editable. If the editor sets gblnSetFlag when closed, the screen is
                ' reset so the new definition takes effect.
                Dim objFrmH0391MH_変更 As New FrmH0391MH_変更
                objFrmH0391MH_変更.mXml画面定義.Xml名称 = mXml画面定義.Xml名称
                objFrmH0391MH_変更.mXml画面定義.Xmlタイトル = mXml画面定義.Xmlタイトル
                objFrmH0391MH_変更.mXml画面定義.Xml種別 = mXml画面定義.Xml種別
                objFrmH0391MH_変更.mXml画面定義.Xmlヘダー = mXml画面定義.Xmlヘダー
                objFrmH0391MH_変更.mXml画面定義.Xml処理日付 = mXml画面定義.Xml処理日付
                objFrmH0391MH_変更.mXml画面定義.Xml店舗 = mXml画面定義.Xml店舗
                objFrmH0391MH_変更.mXml画面定義.Xml区分 = mXml画面定義.Xml区分
                objFrmH0391MH_変更.mXml画面定義.Xml仕入先 = mXml画面定義.Xml仕入先
                objFrmH0391MH_変更.mXml画面定義.Xml伝票日付 = mXml画面定義.Xml伝票日付
                objFrmH0391MH_変更.mXml画面定義.Xml伝票番号 = mXml画面定義.Xml伝票番号
                objFrmH0391MH_変更.mXml画面定義.Xml行番号 = mXml画面定義.Xml行番号
                objFrmH0391MH_変更.mXml画面定義.Xml担当者 = mXml画面定義.Xml担当者
                objFrmH0391MH_変更.mXml画面定義.Xmlメーカー = mXml画面定義.Xmlメーカー
                objFrmH0391MH_変更.mXml画面定義.Xml部門 = mXml画面定義.Xml部門
                objFrmH0391MH_変更.mXml画面定義.Xml商品 = mXml画面定義.Xml商品
                objFrmH0391MH_変更.mXml画面定義.Xml特売 = mXml画面定義.Xml特売
                objFrmH0391MH_変更.mXml画面定義.Xml発注 = mXml画面定義.Xml発注
                objFrmH0391MH_変更.mXml画面定義.Xml委託 = mXml画面定義.Xml委託
                objFrmH0391MH_変更.mXml画面定義.Xml数量 = mXml画面定義.Xml数量
                objFrmH0391MH_変更.mXml画面定義.Xml原価 = mXml画面定義.Xml原価
                objFrmH0391MH_変更.mXml画面定義.Xml原価S = mXml画面定義.Xml原価S
                objFrmH0391MH_変更.mXml画面定義.Xml原価N = mXml画面定義.Xml原価N
                objFrmH0391MH_変更.mXml画面定義.Xml売価 = mXml画面定義.Xml売価
                objFrmH0391MH_変更.mXml画面定義.Xml売価S = mXml画面定義.Xml売価S
                objFrmH0391MH_変更.mXml画面定義.Xml売価N = mXml画面定義.Xml売価N
                objFrmH0391MH_変更.mXml画面定義.Xml原価合計 = mXml画面定義.Xml原価合計
                objFrmH0391MH_変更.mXml画面定義.Xml原価合計S = mXml画面定義.Xml原価合計S
                objFrmH0391MH_変更.mXml画面定義.Xml原価合計N = mXml画面定義.Xml原価合計N
                objFrmH0391MH_変更.mXml画面定義.Xml売価合計 = mXml画面定義.Xml売価合計
                objFrmH0391MH_変更.mXml画面定義.Xml売価合計S = mXml画面定義.Xml売価合計S
                objFrmH0391MH_変更.mXml画面定義.Xml売価合計N = mXml画面定義.Xml売価合計N
                objFrmH0391MH_変更.mXml画面定義.Xml品番 = mXml画面定義.Xml品番
                objFrmH0391MH_変更.mXml画面定義.Xmlカラー = mXml画面定義.Xmlカラー
                objFrmH0391MH_変更.mXml画面定義.Xmlサイズ = mXml画面定義.Xmlサイズ
                objFrmH0391MH_変更.mXml画面定義.Xml季節 = mXml画面定義.Xml季節
                objFrmH0391MH_変更.mXml画面定義.Xml帳合先 = mXml画面定義.Xml帳合先
                objFrmH0391MH_変更.mXml画面定義.Xmlカラー名称 = mXml画面定義.Xmlカラー名称
                objFrmH0391MH_変更.mXml画面定義.Xmlサイズ名称 = mXml画面定義.Xmlサイズ名称
                objFrmH0391MH_変更.mXml画面定義.Xml税区分 = mXml画面定義.Xml税区分
                objFrmH0391MH_変更.mXml画面定義.Xml在庫更新 = mXml画面定義.Xml在庫更新
                objFrmH0391MH_変更.mXml画面定義.Xmlパーセント歩積み = mXml画面定義.Xmlパーセント歩積み
                objFrmH0391MH_変更.mXml画面定義.Xml金額歩積み = mXml画面定義.Xml金額歩積み
                objFrmH0391MH_変更.mXml画面定義.Xml素原価 = mXml画面定義.Xml素原価
                objFrmH0391MH_変更.mXml画面定義.Xml素原価S = mXml画面定義.Xml素原価S
                objFrmH0391MH_変更.mXml画面定義.Xml素原価N = mXml画面定義.Xml素原価N
                objFrmH0391MH_変更.mXml画面定義.Xml素原価合計 = mXml画面定義.Xml素原価合計
                objFrmH0391MH_変更.mXml画面定義.Xml素原価合計S = mXml画面定義.Xml素原価合計S
                objFrmH0391MH_変更.mXml画面定義.Xml素原価合計N = mXml画面定義.Xml素原価合計N
                objFrmH0391MH_変更.mXml画面定義.XmlT値引 = mXml画面定義.XmlT値引
                objFrmH0391MH_変更.mXml画面定義.XmlT送料 = mXml画面定義.XmlT送料
                objFrmH0391MH_変更.mXml画面定義.XmlT消費税 = mXml画面定義.XmlT消費税

                objFrmH0391MH_変更.mXml画面定義.Xml読込ファイル = mXml画面定義.Xml読込ファイル
                objFrmH0391MH_変更.mXml画面定義.Xml正常ファイル = mXml画面定義.Xml正常ファイル
                objFrmH0391MH_変更.mXml画面定義.Xmlエラーファイル = mXml画面定義.Xmlエラーファイル
                objFrmH0391MH_変更.mXml画面定義.Xml帳票ヘッダーA = mXml画面定義.Xml帳票ヘッダーA
                objFrmH0391MH_変更.mXml画面定義.Xmlプリンター = mXml画面定義.Xmlプリンター

                objFrmH0391MH_変更.gblnRead_only = False
                objFrmH0391MH_変更.ShowDialog()
                If objFrmH0391MH_変更.gblnSetFlag Then
                    Call sub画面初期化()
                End If
                objFrmH0391MH_変更 = Nothing
                CntFP.cntsubFP_Disp(1)
        End Select

    End Sub
    Private Sub sub処理区分画面設定()

    End Sub
    ''' <summary>
    ''' intTag picks an entry of gudt項目Data, and its intColam selects the master list (14 is staff).
    ''' Both filter conditions are cleared before the dialog opens. The dialog grows to 500, or 525
    ''' with the second condition, only when those flags are set.
    ''' </summary>
    Private Sub subHome_Key_Down(intTag As Integer)
        Dim frmMASTER_GET As frmMASTER_GET.mfrmMASTER_GET
        Dim intCol As Integer

        intCol = gudt項目Data(intTag).intColam
        frmMASTER_GET = New frmMASTER_GET.mfrmMASTER_GET

        With frmMASTER_GET
            .mobjCmn = gobjCommDB
            .mcnnMate = gobjCommDB.mcnnMate
            .mblnInCond1_Flag = False
            .mstrInCond1_Name = ""
            .mlngInCond1_From = 0
            .mlngInCond1_To = 0
            .mblnInCond2_Flag = False
            .mstrInCond2_Name = ""
            .mlngInCond2_From = 0
            .mlngInCond2_To = 0
            .mintInMaster = intCol
            .mintInKaisya = gintIni会社
        End With

        ' The cancel flag is set before the dialog, so an abandoned pick leaves it True for the
        ' caller.
        mblnChk_Cancel = True
        Select Case intCol
            Case 14
            Case 25
            Case 9

        End Select
        With frmMASTER_GET
            If .mblnInCond1_Flag Then
                .Height = 500
                If .mblnInCond2_Flag Then
                    .Height = 525
                End If
            End If

            .ShowDialog()

            If .mblnOutFlag Then
                Select Case .mintInMaster
                    ' The picked staff code is written as four digits and then validated with a
                    ' password check. mblnChk_Cancel is cleared first, or subTANTO_Get would skip
                    ' the check.
                    Case 14 ''--- 担当者

                        CntHP.mcntHP_NAME(8) = Format(.mlngOutCD, "0000")
                        mblnChk_Cancel = False
                        Call subTANTO_Get(True)
                        Me.SelectNextControl(Me.ActiveControl, True, True, True, True)
                        subFkey_Function()

                    Case 25


                End Select
            Else
                ' When nothing is picked from the header entry (tag 0), the key bar is restored
                ' from Fkey.
                If intTag = 0 Then
                    subFkey_Function()
                End If

            End If
        End With
        frmMASTER_GET = Nothing

    End Sub
    ''' <summary>
    ''' Validates the staff code text in header slot 8. mblnERR_On is set at entry and cleared only
    ''' by subTANTO_OK, so it stays True unless a code is accepted. With blnCheck False no password
    ''' is asked. With True, a stored password of 0 means none is needed; otherwise the entered
    ''' password must match. A mismatch or an unknown code reopens the picker, which can call back
    ''' here, so the cycle repeats until a valid pick or a cancel. When mblnChk_Cancel is True the
    ''' check is skipped and only the header is redrawn. The flag is always reset to False on exit.
    ''' </summary>
    Private Sub subTANTO_Get(blnCheck As Boolean)
        Dim lngCode As Long

        mblnERR_On = True
        If mblnChk_Cancel = False Then
            lngCode = CntHP.mcntHP_NAME(8)
            gobjTanto.mintKAISYA = gintIni会社
            gobjTanto.mlngCD = lngCode
            If gobjTanto.fncTANTO_Check() = True Then

                If blnCheck = False Then
                    Call subTANTO_OK(lngCode)
                Else
                    If gobjTanto.mintPassWord = 0 Then
                        Call subTANTO_OK(lngCode)
                    Else
                        gobjPassWord.ShowDialog()
                        If gobjTanto.mintPassWord = gobjPassWord.mintPassWord Then
                            Call subTANTO_OK(lngCode)
                        Else
                            MsgBox("パスワードが違います。担当者入力できません")
                            mblnERR_On = True
                            subHome_Key_Down(0)
                        End If
                    End If
                End If
            Else
                CntHP.mcntHP_NAME(9) = "担当者未登録"
                mblnERR_On = True
                subHome_Key_Down(0)
            End If
        End If
        CntHP.mcntHP_Disp()
        mblnChk_Cancel = False

    End Sub
    ''' <summary>
    ''' Accepts a staff code: the header shows it as five digits (42 becomes 00042) with the name in
    ''' slot 9, and the global code and level are updated for later saving at FormClosed.
    ''' </summary>
    Private Sub subTANTO_OK(lngTANTO As Long)
        CntHP.mcntHP_NAME(8) = Format(lngTANTO, "00000")
        CntHP.mcntHP_NAME(9) = gobjTanto.mstrTANTO_Name
        glngIni担当者 = lngTANTO
        gintIni担当Level = gobjTanto.mintLevel
        mblnERR_On = False
    End Sub

    ''' <summary>
    ''' Staff code, level and last-used CSV paths are placed into Xml初期設定 before psb共通終了 is called.
    ''' The connection is closed only if mblnDBOpen is True, and then the shared objects are
    ''' released.
    ''' </summary>
    Private Sub mFrmH0391MH_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast
        gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast = gstrIniCSV_READ_PATHLast

        gobjCommDB.psb共通終了()
        If mblnDBOpen = True Then
            gobjCommDB.mcnnMate.Close()
        End If
        gobjCommDB = Nothing
        gobjTenpo = Nothing
        gobjBumon = Nothing
        gobjTanto = Nothing
        gobjSiire = Nothing
        gobjSystm = Nothing
        gobjMaker = Nothing
        gobjClass = Nothing
        gobjHinban = Nothing
        gobjSname = Nothing
        gobjSyohn = Nothing
        gobjTaxMF = Nothing
        gobjPassWord = Nothing
        gobjJan = Nothing
        gFrm店舗選択 = Nothing
        gobjSITZ = Nothing
    End Sub

    ''' <summary>
    ''' Opens the CSV file chooser, starting in the last-used folder when gintIniCSV_READ_Last is 1
    ''' and in the configured folder otherwise. Status 0 stores the chosen file name. Statuses 1 and
    ''' 2 show messages 21 and 22 and return False. Status 3 returns False without a message. Any
    ''' other status keeps the initial True.
    ''' </summary>
    Private Function FncCSV検索処理() As Boolean

        FncCSV検索処理 = True

        With gobjCommDB
            .mstrCSV_Read_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") + "ＣＳＶ書出し"
            If gintIniCSV_READ_Last = 1 Then
                .mstrCSV_Read_Path = gstrIniCSV_READ_PATHLast
            Else
                .mstrCSV_Read_Path = gstrIniCSV_READ_PATH
            End If
            .mstrCSV_Read_File_Name = "*.CSV"
            .mstrCSV_Read_Name = "*.CSV"

            ' This second assignment replaces the title set above: the header title with
            ' full-width and half-width spaces removed, then an underscore, the program id and
            ' .csv.
            .mstrCSV_Read_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") + "_" + gstrPGMID + ".csv"


            .pfcCSV_READ_Main()

            Select Case .mintCSV_Read_Status
                Case 0
                    FncCSV検索処理 = True
                    gstrCSV_File_Name = .mstrCSV_Read_File_Name
                Case 1

                    If .FncGET_MSG(21, 21) = True Then
                        CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    CntFP.cntsubFP_Disp(5)
                    FncCSV検索処理 = False

                Case 2

                    If .FncGET_MSG(22, 22) = True Then
                        CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    CntFP.cntsubFP_Disp(5)
                    FncCSV検索処理 = False
                Case 3
                    FncCSV検索処理 = False

            End Select

        End With
    End Function
    ''' <summary>
    ''' Prepares the tax work table: TAXNO is an Integer primary key, so each tax number can have
    ''' only one row, and DKEI is a Decimal total; both default to 0. Clear removes rows but not
    ''' columns, and Columns.Add throws DuplicateNameException for a name already present, so this
    ''' must run on a table that does not yet have these columns.
    ''' </summary>
    Private Sub SubTaxWork_Set()

        Dim objTAXNO(0) As DataColumn

        gdtbTaxWork.Clear()
        objTAXNO(0) = gdtbTaxWork.Columns.Add("TAXNO", GetType(Integer))
        gdtbTaxWork.Columns("TAXNO").DefaultValue = 0
        gdtbTaxWork.PrimaryKey = objTAXNO
        gdtbTaxWork.Columns.Add("DKEI", GetType(Decimal))
        gdtbTaxWork.Columns("DKEI").DefaultValue = 0

    End Sub


End Class
