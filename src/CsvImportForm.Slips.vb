' Part of a CSV import form that copies parsed slip lines from gudtSITZM into the detail array
' gudtM, the slip key gudtKEY and the running totals gudtT, then hands all three to gobjSITZ for
' insertion. subSITZM_Set handles one detail line, and also adds its amount into gdtbTaxWork by
' tax number when gintMaisaiTax is 3. subSITZT_Set then settles discount, shipping and tax, and
' FncSITZ_Write passes the arrays on, so details must be set before totals and totals before the
' write. The form also resets its screen and runs a PDF save dialog.
Partial Public Class CsvImportForm
    Inherits System.Windows.Forms.Form

    '共通

#Region "新構造体 Xmlデーター定義 "

    ''' <summary>
    ''' Every field is a String, so numeric items such as quantity, cost and price are held as text
    ''' and must be converted by whoever reads them.
    ''' </summary>
    Structure XmlData
        Dim Xml名称 As String
        Dim Xmlタイトル As String
        Dim Xml種別 As String
        Dim Xmlヘダー As String
        Dim Xml処理日付 As String
        Dim Xml店舗 As String
        Dim Xml区分 As String
        Dim Xml仕入先 As String
        Dim Xml伝票日付 As String
        Dim Xml伝票番号 As String
        Dim Xml行番号 As String
        Dim Xml担当者 As String
        Dim Xmlメーカー As String
        Dim Xml部門 As String
        Dim Xml商品 As String
        Dim Xml特売 As String
        Dim Xml発注 As String
        Dim Xml委託 As String
        Dim Xml数量 As String
        Dim Xml原価 As String
        Dim Xml原価S As String
        Dim Xml原価N As String
        Dim Xml売価 As String
        Dim Xml売価S As String
        Dim Xml売価N As String
        Dim Xml原価合計 As String
        Dim Xml原価合計S As String
        Dim Xml原価合計N As String
        Dim Xml売価合計 As String
        Dim Xml売価合計S As String
        Dim Xml売価合計N As String
        Dim Xml品番 As String
        Dim Xmlカラー As String
        Dim Xmlサイズ As String
        Dim Xml季節 As String
        Dim Xml帳合先 As String
        Dim Xmlカラー名称 As String
        Dim Xmlサイズ名称 As String
        Dim Xml税区分 As String
        Dim Xml在庫更新 As String
        Dim Xmlパーセント歩積み As String
        Dim Xml金額歩積み As String
        Dim Xml素原価 As String
        Dim Xml素原価S As String
        Dim Xml素原価N As String
        Dim Xml素原価合計 As String
        Dim Xml素原価合計S As String
        Dim Xml素原価合計N As String
        Dim XmlT値引 As String
        Dim XmlT送料 As String
        Dim XmlT消費税 As String
        Dim Xml読込ファイル As String
        Dim Xml正常ファイル As String
        Dim Xmlエラーファイル As String
        Dim Xml帳票ヘッダーA As String
        Dim Xmlプリンター As String

    End Structure
#End Region

    Private Sub subSITZM_Set(ByVal intLine As Integer)
        ' ReDim Preserve grows gudtM to gintWriteLine + 1 elements and keeps the earlier ones.
        ' This method never changes gintWriteLine, so the caller must advance it between lines or
        ' the same slot is overwritten.
        ReDim Preserve gudtM(gintWriteLine)

        With gudtSITZM(intLine)
            gudtM(gintWriteLine).intLine = .mintGYO
            gudtM(gintWriteLine).lngTANTO = .mlngTANTO
            gudtM(gintWriteLine).intMAKER = .mintMaker
            gudtM(gintWriteLine).intBUMON = .mintBUMON
            gudtM(gintWriteLine).lngJAN = .mlngJAN
            gudtM(gintWriteLine).intTOKUBAI = .mintTOKUBAI
            gudtM(gintWriteLine).intHAHOU = .mintHAHOU
            gudtM(gintWriteLine).intITAK = .mintITAK
            gudtM(gintWriteLine).intTAXKUBN = .mintTAXKUBN
            gudtM(gintWriteLine).decKOSU = .mdecKOSU
            gudtM(gintWriteLine).decDKIN = .mdecDKIN
            gudtM(gintWriteLine).decDKINS = .mdecDKINS
            gudtM(gintWriteLine).decDKINN = .mdecDKINN
            gudtM(gintWriteLine).decUKIN = .mdecUKIN
            gudtM(gintWriteLine).decUKINS = .mdecUKINS
            gudtM(gintWriteLine).decUKINN = .mdecUKINN
            gudtM(gintWriteLine).decDKEI = .mdecDKEI
            gudtM(gintWriteLine).decDKEIS = .mdecDKEIS
            gudtM(gintWriteLine).decDKEIN = .mdecDKEIN
            gudtM(gintWriteLine).decUKEI = .mdecUKEI
            gudtM(gintWriteLine).decUKEIS = .mdecUKEIS
            gudtM(gintWriteLine).decUKEIN = .mdecUKEIN
            gudtM(gintWriteLine).decDKEI = .mdecDKEI
            gudtM(gintWriteLine).decDKEIS = .mdecDKEIS
            gudtM(gintWriteLine).intZKOSIN = .mintZKOUSIN
            gudtM(gintWriteLine).strHINBAN = .mstrHINBAN
            gudtM(gintWriteLine).intCOLONO = .mintCOLONO
            gudtM(gintWriteLine).intSIZENO = .mintSIZENO
            gudtM(gintWriteLine).intKISETU = .mintKISETU
            gudtM(gintWriteLine).strCOLONAME = .mstrCOLOR
            gudtM(gintWriteLine).strSIZENAME = .mstrSSIZE
            gudtM(gintWriteLine).decBUDUMI_P = .mdecBUDUMI_P
            gudtM(gintWriteLine).decBUDUMI_PKIN = .mdecBUDUMI_PKIN
            gudtM(gintWriteLine).decBUDUMI_PKEI = .mdecBUDUMI_PKEI
            gudtM(gintWriteLine).decBUDUMI_KIN = .mdecBUDUMI_KIN
            gudtM(gintWriteLine).decBUDUMI_KEI = .mdecBUDUMI_KEI
            gudtM(gintWriteLine).decSDKIN = .mdecSDKIN
            gudtM(gintWriteLine).decSDKINS = .mdecSDKINS
            gudtM(gintWriteLine).decSDKINN = .mdecSDKINN
            gudtM(gintWriteLine).decSDKEI = .mdecSDKEI
            gudtM(gintWriteLine).decSDKEIS = .mdecSDKEIS
            gudtM(gintWriteLine).decSDKEIN = .mdecSDKEIN
            ' intERR is set only for a flagged line and is otherwise left as it was.
            If .mintERR = 1 Then
                gudtM(gintWriteLine).intERR = 99999999
            End If

            ' The key is overwritten on every call, so the key passed to FncSITZ_Write is the one
            ' from the last line set.
            gudtKEY.intKAISYA = gintIni会社
            gudtKEY.intS_DATE = .mintSDATE
            gudtKEY.intTENPO = .mintTENPO
            gudtKEY.intKUBN = .mintKUBN
            gudtKEY.intSIIRE = .mintSIIRE
            gudtKEY.intDDATE = .mintDDATE
            gudtKEY.intDENP = .mintDENP
            gudtKEY.intCYOUAI = .mintTYOUAI

            ' The person in charge is also taken from the last line, while the amounts below
            ' accumulate across all lines.
            gudtT.lngTANTO = .mlngTANTO
            gudtT.decTKOSU = gudtT.decTKOSU + .mdecKOSU
            gudtT.decTDKEI = gudtT.decTDKEI + .mdecDKEI
            gudtT.decTDKEIS = gudtT.decTDKEIS + .mdecDKEIS
            gudtT.decTDKEIN = gudtT.decTDKEIN + .mdecDKEIN
            gudtT.decTUKEI = gudtT.decTUKEI + .mdecUKEI
            gudtT.decTUKEIS = gudtT.decTUKEIS + .mdecUKEIS
            gudtT.decTUKEIN = gudtT.decTUKEIN + .mdecUKEIN

            ' Only tax class 0 feeds the taxed bases and the tax. With mintSOUGAKU 0, mode 1 adds
            ' the line's own tax. Mode 2 adds the tax-inclusive cost minus the cost, for example
            ' 1100 - 1000 = 100. Mode 3 adds nothing here and collects the cost per tax number for
            ' FncSITZT_TAX_Comp. Any other mode adds no tax.
            If .mintTAXKUBN = 0 Then
                gudtT.decSZEI_TAISYO_D = gudtT.decSZEI_TAISYO_D + .mdecDKEI
                gudtT.decSZEI_TAISYO_U = gudtT.decSZEI_TAISYO_U + .mdecUKEI
                gudtT.decSZEI_TAISYO_SD = gudtT.decSZEI_TAISYO_SD + .mdecSDKEI
                If .mintSOUGAKU = 0 Then
                    Select Case gintMaisaiTax
                        Case 1
                            gudtT.decTAXKIN = gudtT.decTAXKIN + .mdecTAXKIN
                        Case 2
                            gudtT.decTAXKIN = gudtT.decTAXKIN + (.mdecDKEIS - .mdecDKEI)
                        Case 3
                            Call SubTAXKIN_Set(.mintBUMON, .mdecDKEI)
                    End Select
                End If
            End If
            ' Classes 1 and 2 build their own bases and add no tax. A class outside 0 to 2 adds to
            ' no base.
            If .mintTAXKUBN = 1 Then
                gudtT.decUZEI_TAISYO_D = gudtT.decUZEI_TAISYO_D + .mdecDKEI
                gudtT.decUZEI_TAISYO_U = gudtT.decUZEI_TAISYO_U + .mdecUKEI
            End If
            If .mintTAXKUBN = 2 Then
                gudtT.decHZEI_TAISYO_D = gudtT.decHZEI_TAISYO_D + .mdecDKEI
                gudtT.decHZEI_TAISYO_U = gudtT.decHZEI_TAISYO_U + .mdecUKEI
            End If
            ' Discount and shipping are reset on every detail line. Only the 999-line branch of
            ' subSITZT_Set sets them, so it must run after the last detail.
            gudtT.decNEBIKI = 0
            gudtT.decSORYO = 0
            gudtT.decTSDKEI = gudtT.decTSDKEI + .mdecSDKEI
            gudtT.decTSDKEIS = gudtT.decTSDKEIS + .mdecSDKEIS
            gudtT.decTSDKEIN = gudtT.decTSDKEIN + .mdecSDKEIN
            gintTouroku_Co = gintTouroku_Co + 1
        End With
    End Sub
    ''' <summary>
    ''' A record with line number 999 carries the slip's discount and shipping and, when mintSOUGAKU
    ''' is 0, its tax, which replaces whatever was added up. For any other record, mode 3 recomputes
    ''' the tax from the per-tax-number sums instead.
    ''' </summary>
    Private Sub subSITZT_Set(ByVal intLine As Integer)
        With gudtSITZM(intLine)
            If .mintGYO = 999 Then
                gudtT.decNEBIKI = .mdecNEBIK
                gudtT.decSORYO = .mdecSORYO

                If .mintSOUGAKU = 0 Then
                    gudtT.decTAXKIN = .mdecTAXKIN
                End If
            Else
                If .mintSOUGAKU = 0 And gintMaisaiTax = 3 Then
                    gudtT.decTAXKIN = FncSITZT_TAX_Comp()
                End If
            End If
        End With
    End Sub

    Private Function FncSITZ_Write() As Boolean
        Dim blnResult As Boolean = True
        Dim intWriteMax As Integer

        ' The highest index in use, not a count. When gudtM runs 0 to 3, Length is 4 and
        ' intWriteMax is 3.
        intWriteMax = gudtM.Length - 1

        gobjSITZ.mudtM = gudtM
        gobjSITZ.mintM_udt_Max = intWriteMax
        gobjSITZ.mudtT = gudtT
        gobjSITZ.mudtKey = gudtKEY
        gobjSITZ.PintInsert_Gyo_Type = gintInsert_Gyo_Type

        With gobjSITZ
            ' A nonzero flag on item 12 makes gobjSITZ use the person from the data. It is read
            ' from element 1, so gudtM needs at least two elements here.
            If gudt項目Data(12).intFlag = 0 Then
                .gblnUseDataTanto = False
            Else
                .gblnUseDataTanto = True
                .mlngTANTO = .mudtM(1).lngTANTO
            End If

        End With

        ' The result is whatever the insert routine returns; nothing here checks or rolls back.
        blnResult = gobjSITZ.FncSITZ_Insert_Syori()

        Return blnResult

    End Function

    ''' <summary>
    ''' Looks up the department's tax number, using 1 when the department is not found, and adds
    ''' decDKEI to that tax number's row. For example, costs of 1000 and 500 in departments with tax
    ''' number 2 leave one row, TAXNO 2, DKEI 1500.
    ''' </summary>
    Private Sub SubTAXKIN_Set(ByVal intBUMON As Integer, ByVal decDKEI As Decimal)
        Dim intTAXNO As Integer
        Dim drwTAX As System.Data.DataRow
        Dim objKEY As Object()

        ReDim objKEY(0)
        With gobjBumon
            'モジュール変数の初期化
            .sub部門_Clear_All()
            .mudtBUMON(0).mintKAISYA = gintIni会社
            .mudtBUMON(0).mintCD = intBUMON
            If .fnc部門_get = True Then
                intTAXNO = .mudtBUMON(0).mintTAXNO
            Else
                intTAXNO = 1
            End If
        End With
        objKEY(0) = intTAXNO

        ' Rows.Find needs gdtbTaxWork to have a one-column primary key matching TAXNO, or it
        ' throws.
        drwTAX = gdtbTaxWork.Rows.Find(objKEY)
        If drwTAX Is Nothing Then
            drwTAX = gdtbTaxWork.NewRow
            drwTAX.Item("TAXNO") = intTAXNO
            drwTAX.Item("DKEI") = decDKEI
            gdtbTaxWork.Rows.Add(drwTAX)
        Else
            drwTAX.Item("DKEI") = CDec(drwTAX.Item("DKEI")) + decDKEI
        End If

    End Sub
    ''' <summary>
    ''' Tax is figured once per tax number on the summed cost rather than per line, so rounding
    ''' happens once per group. If gdtbTaxWork has no rows, the result is 0.
    ''' </summary>
    Private Function FncSITZT_TAX_Comp() As Decimal
        Dim intTAXNO As Integer
        Dim decDKEI As Decimal
        Dim decTAXKIN As Decimal
        Dim drwTAX As System.Data.DataRow
        Dim intLoop As Integer

        FncSITZT_TAX_Comp = 0
        decTAXKIN = 0

        For intLoop = 0 To gdtbTaxWork.Rows.Count - 1
            drwTAX = gdtbTaxWork.Rows(intLoop)
            intTAXNO = CInt(drwTAX.Item("TAXNO"))
            decDKEI = CDec(drwTAX.Item("DKEI"))
            decTAXKIN = decTAXKIN + FncTAX_CompT(intTAXNO, decDKEI)
        Next
        FncSITZT_TAX_Comp = decTAXKIN

    End Function

    ''' <summary>
    ''' The result of FncTaxSyori minus decDKEI is taken as the tax, so that result is treated as a
    ''' tax-inclusive amount. If it returned 1100 for 1000, the tax would be 100. It uses
    ''' gudtKEY.intS_DATE, so subSITZM_Set must have filled the key first.
    ''' </summary>
    Private Function FncTAX_CompT( _
        ByVal intTaxNo As Integer, _
        ByVal decDKEI As Decimal _
        ) As Decimal

        Dim decTAXKIN As Decimal
        decTAXKIN = 0

        With gobj共通TAX
            ' mintInKeta is reset on the shared tax object before each call, so an earlier setting
            ' does not carry over.
            .mintInKeta = 0

            decTAXKIN = FncTaxSyori(gudtKEY.intS_DATE, _
                                    intTaxNo, _
                                    1, _
                                    mintHasu, _
                                    True, _
                                    decDKEI) - decDKEI

        End With
        Return decTAXKIN

    End Function

    ''' <summary>
    ''' Puts the configured file paths back into the boxes, blanks every count, and describes the
    ''' type and header lines from the 1-line and 2-line flags.
    ''' </summary>
    Public Sub sub画面初期化()
        txtRead_File.Text = gstrReadFile
        txtOK_File.Text = gstrOKFile
        txtNG_File.Text = gstrNGFile
        lblRead_Co.Text = ""
        OkCountLabel.Text = ""
        lblOKNG_Co.Text = ""
        NgCountLabel.Text = ""
        lblSyori_Co.Text = ""

        ErrorOnRadio.Checked = True
        ' The existence of the error file is checked only once, when the screen is reset.
        If System.IO.File.Exists(gstrNGFile) Then
            lblERR_Memo.Text = "エラーデーターがあります。確認してください。"
        Else
            lblERR_Memo.Text = ""
        End If

        If gint1LineFlag = 1 Then
            ' An empty type string gives the shorter message without the type value.
            If gstr種別 = "" Then
                lbl種別.Text = "ファイル種別の行があります。"
            Else
                lbl種別.Text = "ファイル種別の行があります。種別は : " & gstr種別 & " :です。 "
            End If
        Else
            lbl種別.Text = "種別の行はありません。"
        End If

        If gint2LineFlag = 1 Then
            lblヘッド.Text = "ヘダーの行があります。"
        Else
            lblヘッド.Text = "ヘダーの行はありません。"
        End If

        lblTouroku_Co.Text = ""

        '画面クリア
        gFrm店舗選択.mstr名称 = "対象店舗自由"
        gFrm店舗選択.subProc_Ｇ全解除()
        'Fkey
        Fkey(eFnKey.F2) = True
        Fkey(eFnKey.F4) = False
        Fkey(eFnKey.F6) = False
        Fkey(eFnKey.F7) = False
        Fkey(eFnKey.F8) = False
        Fkey(eFnKey.F9) = False
        Fkey(eFnKey.F11) = True
        Fkey(eFnKey.F10) = True
        Fkey(eFnKey.F12) = True
        Fkey(12) = False
        Fkey(13) = True
        Fkey(17) = True
        Fkey(21) = True
        ' The key states above take effect only through subFkey_Function, so it must come after
        ' all Fkey assignments.
        subFkey_Function()

        ' The message is cleared before display mode 5, and both progress values are zeroed before
        ' display mode 6.
        CntFP.mcntFPstrMsg = ""
        CntFP.cntsubFP_Disp(5)
        CntFP.mcntFPintPbar(0) = 0
        CntFP.mcntFPintPbar(1) = 0
        CntFP.cntsubFP_Disp(6)

    End Sub
#Region "PDF出力処理"
    ''' <summary>
    ''' Returns the save dialog's status: 0 a file was chosen, 1 cancelled, 2 a file that cannot be
    ''' used, any other value an error. The file name is the header title with full- and half-width
    ''' spaces removed, then "_", the program ID and ".PDF". For example, "A B" gives "AB_&lt;id&gt;.PDF".
    ''' </summary>
    Private Function FncPDFFile_Out() As Integer
        ' The dialog title uses the same space-free header title.
        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＰＤＦ書出し"
        gobjCommDB.mstrCSV_Write_Path = gstrIniPDF_PATH
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".PDF"
        gobjCommDB.mstrCSV_Write_Filter = "PDFファイル(*.pdf)|*.PDF"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".PDF"
        ' The dialog runs here, and the status is read only after it returns.
        gobjCommDB.pfcCSV_Write_Main()
        FncPDFFile_Out = gobjCommDB.mintCSV_Write_Status
        ' Each case looks up its message by number. If the lookup fails, mcntFPstrMsg is not
        ' changed, so the previous message is shown again.
        Select Case FncPDFFile_Out
            Case 0 'ファイル選択
                With gobjCommDB
                    If .FncGET_MSG(29, 29) = True Then
                        CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                CntFP.cntsubFP_Disp(5)
            Case 1 'キャンセル
                With gobjCommDB
                    If .FncGET_MSG(21, 21) = True Then
                        CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    CntFP.cntsubFP_Disp(5)
                End With
            Case 2 '使用できないファイル
                With gobjCommDB
                    If .FncGET_MSG(22, 22) = True Then
                        CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    CntFP.cntsubFP_Disp(5)
                End With
            Case Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) = True Then
                        CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    CntFP.cntsubFP_Disp(5)
                End With


        End Select

        Return FncPDFFile_Out

    End Function
#End Region

End Class
