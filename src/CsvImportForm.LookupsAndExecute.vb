' Checks codes from imported lines, held in gudtSITZM, against master DataTables, fills unset line
' fields from master records, and converts amounts through the shared tax and fee calculators
' before writing the lines out as multi-line slips. Fnc実行処理 builds the store list and hands over
' to Fnc実行処理_Main, which walks the lines in order. For each line, FncWrite_Item_main decides
' whether to append it to the current slip or to flush that slip first through subSITZT_Set and
' FncSITZ_Write. The open slip lives in shared globals (gudtM, gudtT, gudtKEY, gintWriteLine and
' the gintBack_* keys), which SubData_New resets and SubSITZM_Syori advances, so SubData_New has
' to run before the first line and after every flush. After a run with no failure, Fnc実行後処理 closes
' the open files, rereads the import file to copy each line into the OK or NG result file with its
' status, and deletes the import file.
Imports System.Data.OleDb
Imports System.IO
Imports GrapeCity.ActiveReports.Export.Pdf
Imports GrapeCity.ActiveReports.SectionReportModel
Imports System.Text

Partial Public Class CsvImportForm
    Inherits System.Windows.Forms.Form

#Region " Private 変数 "
#End Region




    ''' <summary>
    ''' Returns True when the store code is 0, meaning not entered, or when gdtbTenpo has a row with
    ''' that key. Rows.Find searches on the table's primary key, so gdtbTenpo must have its
    ''' PrimaryKey set or Find throws. The department, maker, class, supplier and staff checks below
    ''' follow the same pattern against their own tables.
    ''' </summary>
    Private Function FncTenpo_Check(ByVal intCD As Integer) As Boolean

        FncTenpo_Check = True

        Dim objCheck(0) As Object
        Dim drCheck As DataRow

        If intCD = 0 Then
            '0はOK
        Else
            'マスタに存在するかチェック
            objCheck(0) = intCD
            ' A one-element key array is passed, so the table's primary key has to be a single
            ' column.
            drCheck = gdtbTenpo.Rows.Find(objCheck)
            If drCheck Is Nothing Then
                'なし=エラー
                FncTenpo_Check = False
            End If
        End If

    End Function

    Private Function FncBumon_Check(ByVal intCD As Integer) As Boolean

        FncBumon_Check = True

        Dim objCheck(0) As Object
        Dim drCheck As DataRow

        If intCD = 0 Then
            '0はOK
        Else
            'マスタに存在するかチェック
            objCheck(0) = intCD
            drCheck = gdtbBumon.Rows.Find(objCheck)
            If drCheck Is Nothing Then
                'なし=エラー
                FncBumon_Check = False
            End If
        End If

    End Function

    Private Function FncMaker_Check(ByVal intCD As Integer) As Boolean

        FncMaker_Check = True

        Dim objCheck(0) As Object
        Dim drCheck As DataRow

        If intCD = 0 Then
            '0はOK
        Else
            'マスタに存在するかチェック
            objCheck(0) = intCD
            drCheck = gdtbMaker.Rows.Find(objCheck)
            If drCheck Is Nothing Then
                'なし=エラー
                FncMaker_Check = False
            End If
        End If

    End Function

    Private Function FncClass_Check(ByVal intCD As Integer) As Boolean

        FncClass_Check = True

        Dim objCheck(0) As Object
        Dim drCheck As DataRow

        If intCD = 0 Then
            '0はOK
        Else
            'マスタに存在するかチェック
            objCheck(0) = intCD
            drCheck = gdtbClass.Rows.Find(objCheck)
            If drCheck Is Nothing Then
                'なし=エラー
                FncClass_Check = False
            End If
        End If

    End Function

    Private Function FncSiire_Check(ByVal intCD As Integer) As Boolean

        FncSiire_Check = True

        Dim objCheck(0) As Object
        Dim drCheck As DataRow

        If intCD = 0 Then
            '0はOK
        Else
            'マスタに存在するかチェック
            objCheck(0) = intCD
            drCheck = gdtbSiire.Rows.Find(objCheck)
            If drCheck Is Nothing Then
                'なし=エラー
                FncSiire_Check = False
            End If
        End If

    End Function

    ''' <summary>
    ''' The blank test uses the trimmed text, so a value of only spaces is accepted like an empty
    ''' one. A non-blank part number is looked up together with the maker code, so the same part
    ''' number can pass for one maker and fail for another.
    ''' </summary>
    Private Function FncHinban_Check(ByVal intMaker As Integer, ByVal strHinban As String) As Boolean

        FncHinban_Check = True

        Dim objCheck(1) As Object
        Dim drCheck As DataRow

        If Trim(strHinban) = "" Then
            '空白はOK
        Else
            'マスタに存在するかチェック
            objCheck(0) = intMaker
            ' The key values must be in the same order as gdtbHinban's primary key columns (maker,
            ' then part number). The trimmed value is searched, so master entries stored with
            ' padding would not match.
            objCheck(1) = Trim(strHinban)
            drCheck = gdtbHinban.Rows.Find(objCheck)
            If drCheck Is Nothing Then
                'なし=エラー
                FncHinban_Check = False
            End If
        End If

    End Function

    ''' <summary>
    ''' Takes a Long because staff codes are held as Long on the line (mlngTANTO), unlike the
    ''' Integer codes of the other checks.
    ''' </summary>
    Private Function FncTanto_Check(ByVal lngCD As Long) As Boolean

        FncTanto_Check = True

        Dim objCheck(0) As Object
        Dim drCheck As DataRow

        If lngCD = 0 Then
            '0はOK
        Else
            'マスタに存在するかチェック
            objCheck(0) = lngCD
            drCheck = gdtbTanto.Rows.Find(objCheck)
            If drCheck Is Nothing Then
                'なし=エラー
                FncTanto_Check = False
            End If
        End If

    End Function

    ''' <summary>
    ''' Only the sub code decides whether the check is skipped. A line with a nonzero main code and
    ''' sub code 0 passes without any lookup, while a nonzero sub code must exist under that main
    ''' code in gdtbSname.
    ''' </summary>
    Private Function FncSName_Check(ByVal intMain As Integer, ByVal intSub As Integer) As Boolean

        FncSName_Check = True

        Dim objCheck(1) As Object
        Dim drCheck As DataRow

        If intSub = 0 Then
            '0はOK
        Else
            'マスタに存在するかチェック
            objCheck(0) = intMain
            objCheck(1) = intSub
            drCheck = gdtbSname.Rows.Find(objCheck)
            If drCheck Is Nothing Then
                'なし=エラー
                FncSName_Check = False
            End If
        End If

    End Function

    ''' <summary>
    ''' Reads the supplier record for the line's supplier code through the shared gobjSiire object.
    ''' sub_Clear_All runs first so that no fields are left over from an earlier line's lookup. If
    ''' the supplier is not found, the line is left unchanged.
    ''' </summary>
    Private Sub subSIIRE_Data_GET(ByVal intline As Integer)

        '入力された仕入先で仕入データを読み込む
        Dim intSiire As Integer
        intSiire = gudtSITZM(intline).mintSIIRE

        Dim objSiire As clsSIIRE.mclsSIIRE
        objSiire = gobjSiire
        objSiire.sub_Clear_All()

        objSiire.mudtSIIRE(0).mintKAISYA = gintIni会社
        objSiire.mudtSIIRE(0).mintCD = intSiire
        If objSiire.fnc仕入先_get Then
            ' The account supplier comes from the supplier master only when item 54's flag is 0.
            If gudt項目Data(54).intFlag = 0 Then
                gudtSITZM(intline).mintTYOUAI = objSiire.mudtSIIRE(0).mintCYOUAI
            End If
        End If
        objSiire = Nothing

    End Sub

    ''' <summary>
    ''' Looks up the line's department in the shared gobjBumon object and, when it is found,
    ''' replaces the line's tax class (mintTAXKUBN) with the department's mintSIRTAX. If the
    ''' department is missing, the line keeps its own tax class.
    ''' </summary>
    Private Sub subBUMON_Data_GET(ByVal intline As Integer)

        Dim intBumon As Integer
        intBumon = gudtSITZM(intline).mintBUMON

        Dim objBumon As clsBUMON.mclsBUMON
        objBumon = gobjBumon
        objBumon.sub部門_Clear_All()

        objBumon.mudtBUMON(0).mintKAISYA = gintIni会社
        objBumon.mudtBUMON(0).mintCD = intBumon
        If objBumon.fnc部門_get Then
            If gudtSITZM(intline).mintTAXKUBN = 9 Then
                gudtSITZM(intline).mintTAXKUBN = objBumon.mudtBUMON(0).mintSIRTAX
            Else
                gudtSITZM(intline).mintTAXKUBN = objBumon.mudtBUMON(0).mintSIRTAX
            End If
        End If
        objBumon = Nothing

    End Sub

    ''' <summary>
    ''' Looks up the product by store and JAN code on the line. If that misses, it retries once with
    ''' store code 0 before giving up. Only a hit calls subSyohn_Data_Set, which reads gobjSyohn row
    ''' 0 as filled by this lookup, so the two must run in this order.
    ''' </summary>
    Private Sub subSyohn_Data_GET(ByVal intLine As Integer)

        Dim intTenpo As Integer
        Dim lngCode As Long

        intTenpo = gudtSITZM(intLine).mintTENPO
        lngCode = gudtSITZM(intLine).mlngJAN

        Dim objSyohn As ProductRecord
        objSyohn = gobjSyohn
        objSyohn.sub商品_Clear_All()

        objSyohn.mudtSYOHN(0).mintKAISYA = gintIni会社
        objSyohn.mudtSYOHN(0).mintTENPO = intTenpo
        objSyohn.mudtSYOHN(0).mlngCD = lngCode
        If objSyohn.fnc商品_get = False Then
            ' Only the store part of the key is changed. The company and code set above stay in
            ' row 0 for the second fnc商品_get.
            objSyohn.mudtSYOHN(0).mintTENPO = 0
            If objSyohn.fnc商品_get = False Then
                '該当なし
            Else
                subSyohn_Data_Set(intLine)
            End If
        Else
            subSyohn_Data_Set(intLine)
        End If
        objSyohn = Nothing

    End Sub

    ''' <summary>
    ''' Copies each product field into the line only when the matching gudt項目Data flag is 0. A flag
    ''' of 1 keeps the value read from the file. The supplier is also copied only when
    ''' gintKoteiSiire is 0, so a nonzero gintKoteiSiire keeps the line's own supplier whatever its
    ''' flag.
    ''' </summary>
    Private Sub subSyohn_Data_Set(ByVal intline As Integer)

        With gudtSITZM(intline)
            If gintKoteiSiire = 0 Then
                If gudt項目Data(6).intFlag = 0 Then
                    .mintSIIRE = gobjSyohn.mudtSYOHN(0).mintSIIRE
                End If
            End If
            If gudt項目Data(12).intFlag = 0 Then
                .mlngTANTO = gobjSyohn.mudtSYOHN(0).mlngTANTO
            End If
            If gudt項目Data(13).intFlag = 0 Then
                .mintMaker = gobjSyohn.mudtSYOHN(0).mintMAKER
            End If
            If gudt項目Data(14).intFlag = 0 Then
                .mintBUMON = gobjSyohn.mudtSYOHN(0).mintBUMON
            End If
            If gudt項目Data(18).intFlag = 0 Then
                .mintITAK = gobjSyohn.mudtSYOHN(0).mintITAK
            End If
            If gudt項目Data(41).intFlag = 0 Then
                .mstrHINBAN = gobjSyohn.mudtSYOHN(0).mstrHINBAN
            End If
            If gudt項目Data(42).intFlag = 0 Then
                .mintCOLONO = gobjSyohn.mudtSYOHN(0).mintCOLONO
            End If
            If gudt項目Data(43).intFlag = 0 Then
                .mintSIZENO = gobjSyohn.mudtSYOHN(0).mintSIZENO
            End If
            If gudt項目Data(44).intFlag = 0 Then
                .mintKISETU = gobjSyohn.mudtSYOHN(0).mintKISETU
            End If
            If gudt項目Data(55).intFlag = 0 Then
                .mstrCOLOR = gobjSyohn.mudtSYOHN(0).mstrCOLOR
            End If
            If gudt項目Data(56).intFlag = 0 Then
                .mstrSSIZE = gobjSyohn.mudtSYOHN(0).mstrSSIZE
            End If
            If gudt項目Data(57).intFlag = 0 Then
                .mintTAXKUBN = gobjSyohn.mudtSYOHN(0).mintSIRTAX
            End If
            If gudt項目Data(62).intFlag = 0 Then
                .mdecBUDUMI_P = gobjSyohn.mudtSYOHN(0).mdecBUDUMI_P
                ' Flags 62 and 63 are set to 1 so that subDKINUKIN_SYORI derives this line's fee
                ' amounts. The read puts the definition's flags back after the line.
                gudt項目Data(62).intFlag = 1
            End If
            If gudt項目Data(63).intFlag = 0 Then
                .mdecBUDUMI_KIN = gobjSyohn.mudtSYOHN(0).mdecBUDUMI_KIN
                gudt項目Data(63).intFlag = 1
            End If
        End With

    End Sub

    ''' <summary>
    ''' Accepts 0 as "no date". Otherwise the integer is formatted as four digits, a slash, two
    ''' digits, a slash and two digits, and then parsed. For example, 12345678 becomes 1234/56/78,
    ''' which IsDate rejects, so the result is False. IsDate parses with the current culture's
    ''' rules.
    ''' </summary>
    Private Function FncDate_check(ByVal intdate As Integer) As Boolean

        FncDate_check = True

        If intdate = 0 Then
            '0はOK
        Else
            If IsDate(Format(intdate, "0000/00/00")) Then

            Else
                FncDate_check = False
            End If
        End If

    End Function

    ''' <summary>
    ''' Finds the tax master number through the department and falls back to master number 1 when
    ''' the department is not found. It then has FncTaxSyori convert decSou in the direction chosen
    ''' by blnTAX, with rounding mode mintHasu and 2 decimal places set on the shared gobj共通TAX.
    ''' </summary>
    Private Function FncTAX_Comp(ByVal decSou As Decimal, ByVal blnTAX As Boolean, ByVal intBUMON As Integer, ByVal intTAXKUBN As Integer, ByVal intDATE As Integer) As Decimal

        FncTAX_Comp = 0

        ' Set here because FncTaxSyori sets the amount, rounding type and rate on gobj共通TAX but
        ' not the number of decimal places.
        gobj共通TAX.mintInKeta = 2

        Dim intTAX As Integer

        Dim objBumon As clsBUMON.mclsBUMON
        objBumon = gobjBumon
        objBumon.sub部門_Clear_All()

        objBumon.mudtBUMON(0).mintKAISYA = gintIni会社
        objBumon.mudtBUMON(0).mintCD = intBUMON
        If objBumon.fnc部門_get Then
            intTAX = objBumon.mudtBUMON(0).mintTAXNO
            If intTAXKUBN = 9 Then
                intTAXKUBN = objBumon.mudtBUMON(0).mintSIRTAX
            End If
        Else
            intTAX = 1
        End If
        objBumon = Nothing

        If blnTAX Then
            '税込を税抜きにする
            FncTAX_Comp = FncTaxSyori(intDATE, intTAX, 1, mintHasu, True, decSou)
        Else
            '税抜を税込みにする
            FncTAX_Comp = FncTaxSyori(intDATE, intTAX, 1, mintHasu, False, decSou)
        End If

    End Function

    ''' <summary>
    ''' Returns decSouData unchanged when the tax kind is 2 or when fncTAXMF_Check fails for the
    ''' master number. Otherwise it picks a rate from the tax master and runs the shared gobj共通TAX
    ''' calculator.
    ''' </summary>
    Private Function FncTaxSyori(ByVal intDate As Integer, ByVal intTaxNo As Integer, ByVal intTaxKubn As Integer, ByVal intHasu As Integer, ByVal blnIN As Boolean, ByVal decSouData As Decimal) As Decimal

        '--------------------------------------------------------------------------------
        '機能：TAX計算処理
        '
        '引数：IN  intDate      :ATE
        '          intTaxNo     :TAXマスターNO
        '          intTaxKubn   :TAX区分（1:仕入,2:売上）
        '          intHasu      :端数区分
        '          blnIN        :True/False
        '      Out decSouData   :計算対象額
        '
        '戻値：計算後金額
        '
        '備考：
        '
        '--------------------------------------------------------------------------------

        FncTaxSyori = decSouData
        If intTaxKubn = 2 Then Exit Function

        With gobjTaxMF
            .mintKAISYA = gintIni会社
            .mintCD = intTaxNo
            If .fncTAXMF_Check Then
                Dim decTaxSyori As Decimal

                ' Picks the rate by the switch date mintZDATE. A switch date of 0, or one after
                ' intDate, uses mdecRITU1. A date on or after the switch date uses mdecRITU2. With
                ' mintZDATE = 20 and intDate = 19, RITU1 is used, and with intDate = 20, RITU2 is
                ' used. The comparison is on yyyyMMdd integers, so it only orders correctly for
                ' 8-digit values.
                If .mintZDATE = 0 Or .mintZDATE > intDate Then
                    decTaxSyori = .mdecRITU1
                Else
                    decTaxSyori = .mdecRITU2
                End If

                ' The calculator is used through a pair of fields. With blnIN set, the amount goes
                ' into mdecTAXOutData, subTAXIN runs and mdecTAXInData is returned. Otherwise the
                ' roles of the two fields swap and subTAXOut runs. CInt rounds the rate to a whole
                ' number before it is handed over.
                If blnIN Then
                    With gobj共通TAX
                        .mdecTAXOutData = decSouData
                        .mintInType = intHasu
                        .mintTAX = CInt(decTaxSyori)
                        .subTAXIN()
                    End With
                    FncTaxSyori = gobj共通TAX.mdecTAXInData
                Else
                    With gobj共通TAX
                        .mdecTAXInData = decSouData
                        .mintInType = intHasu
                        .mintTAX = CInt(decTaxSyori)
                        .subTAXOut()
                    End With
                    FncTaxSyori = gobj共通TAX.mdecTAXOutData
                End If
            End If
        End With

    End Function

    ''' <summary>
    ''' A zero amount returns 0 without touching gobj共通Budumi. Otherwise the result is decSDkin +
    ''' (mdecBUDUMIInData - decSDkin) + decBudumiK, which is the calculator's mdecBUDUMIInData plus
    ''' the fixed fee K, worked out with 0 decimal places and rounding mode mintBUDUMI_Hasu.
    ''' </summary>
    Private Function FncSDkin_Dkin(ByVal decSDkin As Decimal, ByVal decBudumiP As Decimal, ByVal decBudumiK As Decimal) As Decimal

        '税抜金額から請求額を求める
        FncSDkin_Dkin = 0

        Dim decBudumi As Decimal = 0

        If decSDkin <> 0 Then
            '●Ｔ／Ｘ＝ＩＮＴ（（税抜金額×部住手数料Ｐ　＋　部住手数料Ｋ）×１．０８）－（税抜金額×部住手数料Ｐ　＋　部住手数料Ｋ）
            gobj共通Budumi.mdecBUDUMIOutData = decSDkin
            gobj共通Budumi.mdecBUDUMIP = decBudumiP
            gobj共通Budumi.mintInType = mintBUDUMI_Hasu
            gobj共通Budumi.mintInKeta = 0
            gobj共通Budumi.subBUDUMIIN()

            '● 税抜金額　＋　消費税  ＋　部住手数料Ｋ
            decBudumi = gobj共通Budumi.mdecBUDUMIInData - decSDkin
            FncSDkin_Dkin = decSDkin + decBudumi + decBudumiK
        End If

    End Function

    ''' <summary>
    ''' This is the reverse of FncSDkin_Dkin. K is taken off the billed amount first, then
    ''' subBUDUMIOut is run on the rest with the same rate, rounding mode and 0 decimal places.
    ''' There is no zero shortcut here, so a billed amount of 0 with a nonzero K is passed on as a
    ''' negative input.
    ''' </summary>
    Private Function FncDkin_SDkin(ByVal decDkin As Decimal, ByVal decBudumiP As Decimal, ByVal decBudumiK As Decimal) As Decimal

        '請求額から税抜金額を求める
        FncDkin_SDkin = 0

        '●Ｂ／ｓ＝ＩＮＴ（（請求額－部住手数料Ｋ）／（１＋１．０８×部住手数料Ｐ））
        gobj共通Budumi.mdecBUDUMIInData = decDkin - decBudumiK
        gobj共通Budumi.mdecBUDUMIP = decBudumiP
        gobj共通Budumi.mintInType = mintBUDUMI_Hasu
        gobj共通Budumi.mintInKeta = 0
        gobj共通Budumi.subBUDUMIOut()

        FncDkin_SDkin = gobj共通Budumi.mdecBUDUMIOutData

    End Function
#Region " テキストボックスマウスクリックイベント "

    ''' <summary>
    ''' Selects the whole text on a click so that typing replaces the value. The cast assumes the
    ''' handler is attached only to TextBox controls; any other sender throws InvalidCastException.
    ''' </summary>
    Private Sub subTextBox_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        Debug.Print(CStr(Now) & Space(1) & "subTextBox_MouseClick:" & CType(sender, System.Windows.Forms.TextBox).Name)
        CType(sender, System.Windows.Forms.TextBox).SelectAll()

    End Sub

#End Region

#Region " 実行後処理 "

    ''' <summary>
    ''' Closes whichever of the read, OK and NG streams are open, then rebuilds the result files.
    ''' The import file is deleted only when Fnc実行後処理_Go returns True.
    ''' </summary>
    Private Function Fnc実行後処理() As Boolean

        '--------------------------------------------------------------------------------
        '機能：実行後処理処理
        '
        '引数：
        '
        '戻値：
        '
        '備考：
        '
        '--------------------------------------------------------------------------------

        Fnc実行後処理 = True

        'ファイルClose
        If gblnRead_File_Lock Then
            ' Each flag is cleared after its stream is closed, so a second call does not close the
            ' same stream again. The read stream is closed before Fnc実行後処理_Go opens gstrReadFile
            ' again and before the file is deleted.
            Fs_READ.Close()
            gblnRead_File_Lock = False
        End If
        If gblnOK_File_Lock Then
            Fs_OK.Close()
            gblnOK_File_Lock = False
        End If
        If gblnNG_File_Lock Then
            Fs_NG.Close()
            gblnNG_File_Lock = False
        End If

        '正常の場合は、READファイル削除
        If Fnc実行後処理_Go() Then
            '読み込みファイル削除
            Dim fi As New FileInfo(gstrReadFile)
            ' The file is deleted only after every line has been copied into the OK or NG file.
            fi.Delete()
        Else
            Fnc実行後処理 = False
        End If

    End Function

#End Region

#Region " 実行後処理_Go "

    ''' <summary>
    ''' Rereads the import file line by line and appends each data line to the OK file when its
    ''' mintERR is 0, and to the NG file otherwise. Each written line gets a status, the line number
    ''' and either the processing date and time or the error text in front of the original text. The
    ''' result is set to True and is not changed in this routine.
    ''' </summary>
    Private Function Fnc実行後処理_Go() As Boolean

        '--------------------------------------------------------------------------------
        '機能：実行後処理処理
        '
        '引数：
        '
        '戻値：
        '
        '備考：
        '
        '--------------------------------------------------------------------------------

        Fnc実行後処理_Go = True

        Dim intLine As Integer
        Dim objReadFile As StreamReader

        intLine = 0

        'ファイルオープン
        objReadFile = New StreamReader(gstrReadFile, System.Text.Encoding.Default)

        'PG制御
        CntFP.mcntFPstrMsg = "後処理中です。"
        CntFP.cntsubFP_Disp(5)
        Me.CntFP.Refresh()

        'プログレスバー最大値
        CntFP.mcntFPintPbar(0) = CInt(Trim(lblRead_Co.Text))
        CntFP.mcntFPintPbar(1) = 0
        CntFP.cntsubFP_Disp(6)
        Me.CntFP.Refresh()

        If gint1LineFlag > 0 And gint2LineFlag > 0 Then
            intLine = -2
        ElseIf gint1LineFlag > 0 Or gint2LineFlag > 0 Then
            intLine = -1
        End If

        Dim LineData As String

        'READデータのFETCH
        Do Until objReadFile.Peek() = -1
            LineData = objReadFile.ReadLine

            intLine = intLine + 1

            If intLine > 0 Then
                ' Lines with mintERR between 1 and 8 are still sent through FncWrite_Item_main
                ' during the run, but here they are written to the NG file as processing errors.
                ' Only 9 gets the unprocessed label.
                If gudtSITZM(intLine).mintERR = 0 Then
                    gobjCommDB.mstrCSV_Write_File_Name = gstrOKFile
                    LineData = "正常," & Format(intLine, "#0") & "," & Format(gudtSITZM(intLine).mintSyoriDate, "00000000") & "," & Format(gudtSITZM(intLine).mintSyoriTime, "00000000") & "," & LineData
                    gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, LineData)
                Else
                    gobjCommDB.mstrCSV_Write_File_Name = gstrNGFile
                    If gudtSITZM(intLine).mintERR = 9 Then
                        ' Commas are removed from the message so that it stays in one field and
                        ' the original CSV text after it keeps its column positions.
                        LineData = "未処理エラー," & Format(intLine, "#0") & "," & Replace(gudtSITZM(intLine).mstrErr, ",", "") & "," & LineData
                    Else
                        LineData = "処理エラー," & Format(intLine, "#0") & "," & Replace(gudtSITZM(intLine).mstrErr, ",", "") & "," & LineData
                    End If
                    gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, LineData)
                End If

                'プログレスバー使用
                CntFP.mcntFPintPbar(1) = intLine
                CntFP.cntsubFP_Disp(6)
            End If

        Loop

        'ファイルClose
        objReadFile.Close()

        'PG制御
        CntFP.mcntFPstrMsg = ""
        CntFP.cntsubFP_Disp(5)
        Me.CntFP.Refresh()

    End Function

#End Region

    ''' <summary>
    ''' When gudt項目Data(2).intFlag is 1, the store selection is skipped and the run starts straight
    ''' away. Otherwise the stores ticked in gFrm店舗選択 are collected first. If that form has no
    ''' stores at all, only a message is shown and True is returned without running anything.
    ''' </summary>
    Private Function Fnc実行処理() As Boolean

        '--------------------------------------------------------------------------------
        '機能：実行処理
        '
        '引数：
        '
        '戻値：
        '
        '備考：
        '
        '--------------------------------------------------------------------------------

        Fnc実行処理 = True

        If gudt項目Data(2).intFlag = 1 Then
            Fnc実行処理 = Fnc実行処理_Main()
            Exit Function
        End If

        If (gFrm店舗選択.mintTenpo_Max = 0) Then
            MsgBox("対象店舗が設定されていません。")
        Else
            Dim intCount As Integer
            Dim intData As Integer

            With gFrm店舗選択
                gintTenpo_max = 0

                ' gintTenpo is filled from index 1 because the count is raised before each ReDim
                ' Preserve, so index 0 is never set. With ticks at positions 0 and 3, the result
                ' is gintTenpo(1) and gintTenpo(2) with gintTenpo_max = 2.
                For intCount = 0 To .mintTenpo_Max - 1
                    If .mudtTENPO_SET(intCount).blnTSEL = True Then
                        intData = .mudtTENPO_SET(intCount).intCd
                        gintTenpo_max = gintTenpo_max + 1
                        ReDim Preserve gintTenpo(gintTenpo_max)
                        gintTenpo(gintTenpo_max) = intData
                    End If
                Next
            End With
            '処理モードへ
            Fnc実行処理 = Fnc実行処理_Main()
        End If


    End Function

    ''' <summary>
    ''' Sends each line with mintERR below 9 to FncWrite_Item_main in file order, stamps the
    ''' processing date and time on lines that succeed, and stops at the first failure. It then
    ''' flushes the last open slip, and only when everything has succeeded does it run Fnc実行後処理.
    ''' </summary>
    Private Function Fnc実行処理_Main() As Boolean

        '--------------------------------------------------------------------------------
        '機能：実行処理（メイン）
        '
        '引数：
        '
        '戻値：
        '
        '備考：
        '
        '--------------------------------------------------------------------------------

        Fnc実行処理_Main = True

        Dim intMAX As Integer = CInt(lblRead_Co.Text)
        Dim intLine As Integer

        gintWrite_Co = 0

        '処理件数 初期化
        gintTouroku_Co = 0

        '事前処理
        '処理間開始処理
        gobjCommDB.psbログ出力("実行処理開始しました。")
        CntFP.mcntFPstrMsg = "実行処理中です。"
        CntFP.cntsubFP_Disp(5)
        Me.CntFP.Refresh()

        '件数等の初期化
        '--プログレスバー最大値
        CntFP.mcntFPintPbar(0) = intMAX
        CntFP.mcntFPintPbar(1) = 0
        CntFP.cntsubFP_Disp(6)
        '--ファイル処理系クラス用設定
        '----請求データ
        gobjSITZ.mintKaisya = gintIni会社
        ' CLng throws if the staff field in CntHP is not numeric, before any line is written.
        gobjSITZ.mlngTANTO = CLng(CntHP.mcntHP_NAME(8))
        gobjSITZ.mstrPGMID = gstrPGMID
        gobjSITZ.mintTNMTNO = gintIni端末
        'READデータのFETCH
        '   項目数分TABLEクラスに値移送
        SubData_New()


        '１行目からロック中以外
        For intLine = 1 To intMAX
            If gudtSITZM(intLine).mintERR < 9 Then

                gintWrite_Co = gintWrite_Co + 1

                If FncWrite_Item_main(intLine) Then
                    gudtSITZM(intLine).mintSyoriDate = CInt(Format(Now, "yyyyMMdd"))
                    gudtSITZM(intLine).mintSyoriTime = CInt(Format(Now, "HHmmss"))
                Else
                    Fnc実行処理_Main = False
                    Exit For
                End If
            End If
            ' The on-screen counters are refreshed only when a count is a multiple of 100. The
            ' exact totals are written after the loop.
            If gintWrite_Co Mod 100 = 0 Then
                lblSyori_Co.Text = Format(gintWrite_Co, "#,##0")
                lblSyori_Co.Refresh()
            End If

            If gintTouroku_Co Mod 100 = 0 Then
                lblTouroku_Co.Text = Format(gintTouroku_Co, "#,##0")
                lblTouroku_Co.Refresh()
            End If
            '--ﾌﾟﾛｸﾞﾚｽ
            CntFP.mcntFPintPbar(1) = intLine
            CntFP.cntsubFP_Disp(6)
        Next

        ' Unless a slip failed, flushes the slip that no GYO 999 line or key change closed. After a
        ' full For loop intLine is intMAX + 1, so intLine - 1 is the last line.
        If Fnc実行処理_Main And gintWriteLine > 0 Then
            subSITZT_Set(intLine - 1)
            Fnc実行処理_Main = FncSITZ_Write()
            SubData_New()
        End If

        '最後に処理件数表示
        lblSyori_Co.Text = Format(gintWrite_Co, "#,##0")
        lblTouroku_Co.Text = Format(gintTouroku_Co, "#,##0")

        'PG制御
        CntFP.mcntFPstrMsg = ""
        CntFP.cntsubFP_Disp(5)
        Me.CntFP.Refresh()

        'Write終了の場合
        If Fnc実行処理_Main Then
            '事後処理
            Fnc実行処理_Main = Fnc実行後処理()
        End If

        If Fnc実行処理_Main Then
            '処理間終了処理
            If gblnAutoRun = False Then
                MsgBox("実行処理を終了しました。")
                gobjCommDB.psbログ出力("実行処理を終了しました。")
            Else
                gobjCommDB.psbログ出力("実行処理を終了しました。")
            End If
        Else
            If gblnAutoRun = False Then
                MsgBox("実行中にエラーが発生しました。")
                gobjCommDB.psbログ出力("実行中にエラーが発生しました。")
            Else
                gobjCommDB.psbログ出力("実行中にエラーが発生しました。")
            End If
        End If

        'ファンションキー設定
        Fkey(12) = False
        ' Function key 12 is switched off whether the run succeeded or failed.
        subFkey_Function()

    End Function

    Private Function FncWrite_Item_main(ByVal intLine As Integer) As Boolean

        ''------------------------------------------------------------------------------------
        ''   実行処理（登録処理）
        ''------------------------------------------------------------------------------------

        FncWrite_Item_main = True

        With gudtSITZM(intLine)
            ' The keys are copied into the gintData_* globals before any branch, because
            ' SubSITZM_Syori later copies them into gintBack_* for the next line's comparison.
            gintGYO = .mintGYO
            gintData_SDATE = .mintSDATE
            gintData_TENPO = .mintTENPO
            gintData_KUBN = .mintKUBN
            gintData_SIIRE = .mintSIIRE
            gintData_DENP = .mintDENP
        End With

        If gudtSITZM(intLine).mintGYO = 999 Then
            SubSITZM_Syori(intLine)
            subSITZT_Set(intLine)
            FncWrite_Item_main = FncSITZ_Write()
            SubData_New()
        Else
            If gintWriteLine > gintSIDENGYO - 1 Then
                ' subSITZT_Set receives the incoming line even though that line is not yet in the
                ' slip being written. It is added by SubSITZM_Syori only after SubData_New has
                ' cleared the slip.
                subSITZT_Set(intLine)
                FncWrite_Item_main = FncSITZ_Write()
                SubData_New()
                SubSITZM_Syori(intLine)
            Else
                If gintWriteLine > 0 Then
                    If gintData_SDATE <> gintBack_SDATE Or gintData_TENPO <> gintBack_TENPO Or gintData_KUBN <> gintBack_KUBN Or gintData_SIIRE <> gintBack_SIIRE Or gintData_DENP <> gintBack_DENP Then
                        subSITZT_Set(intLine)
                        FncWrite_Item_main = FncSITZ_Write()
                        SubData_New()
                        SubSITZM_Syori(intLine)
                    Else
                        SubSITZM_Syori(intLine)
                    End If
                Else
                    SubSITZM_Syori(intLine)
                End If

            End If

        End If


    End Function

    ''' <summary>
    ''' Adds the line to the current slip. The count is raised before subSITZM_Set, so the first
    ''' line of a slip sees gintWriteLine = 1. The line's keys are then stored for the key-change
    ''' test on the next line.
    ''' </summary>
    Private Sub SubSITZM_Syori(ByVal intLine As Integer)

        gintWriteLine = gintWriteLine + 1

        subSITZM_Set(intLine)

        gintBack_SDATE = gintData_SDATE
        gintBack_TENPO = gintData_TENPO
        gintBack_KUBN = gintData_KUBN
        gintBack_SIIRE = gintData_SIIRE
        gintBack_DENP = gintData_DENP


    End Sub

    ''' <summary>
    ''' Empties the current slip. It sets the line count to 0, makes gudtM an empty array, sets the
    ''' trailer to GYO 999 with all totals at zero, keeps only the company in the header key and
    ''' clears the tax work table, so that no amounts carry over from one slip to the next.
    ''' </summary>
    Private Sub SubData_New()

        ''------------------------------------------------------------------------------------
        ''   書込みデータ初期化
        ''------------------------------------------------------------------------------------
        '----請求データ
        '-----ヘッダー
        gintWriteLine = 0
        ReDim gudtM(-1)
        '-----トレール
        gudtT.intGYO = 999
        gudtT.lngTANTO = 0
        gudtT.decTKOSU = 0
        gudtT.decTDKEI = 0
        gudtT.decTDKEIS = 0
        gudtT.decTDKEIN = 0
        gudtT.decTUKEI = 0
        gudtT.decTUKEIS = 0
        gudtT.decTUKEIN = 0
        gudtT.decSZEI_TAISYO_D = 0
        gudtT.decSZEI_TAISYO_U = 0
        gudtT.decSZEI_TAISYO_SD = 0
        gudtT.decUZEI_TAISYO_D = 0
        gudtT.decUZEI_TAISYO_U = 0
        gudtT.decHZEI_TAISYO_D = 0
        gudtT.decHZEI_TAISYO_U = 0
        gudtT.decNEBIKI = 0
        gudtT.decSORYO = 0
        gudtT.decTAXKIN = 0
        gudtT.intITAK = 0
        gudtT.decSKEI = 0
        gudtT.lngTEGATA = 0
        gudtT.intTEDATE = 0
        gudtT.decTESURYO = 0
        gudtT.lngZAN = 0
        gudtT.strMEMO = ""
        gudtT.intDENPR = 0
        gudtT.decTSDKEI = 0
        gudtT.decTSDKEIS = 0
        gudtT.decTSDKEIN = 0

        '-----ヘッダーのキー項目
        gudtKEY.intKAISYA = gintIni会社
        gudtKEY.intS_DATE = 0
        gudtKEY.intTENPO = 0
        gudtKEY.intKUBN = 0
        gudtKEY.intSIIRE = 0
        gudtKEY.intSEQ = 0
        gudtKEY.intDDATE = 0
        gudtKEY.intDENP = 0
        gudtKEY.intCYOUAI = 0
        gdtbTaxWork.Clear()


    End Sub

End Class
