' Validates one CSV field of an import line and stores it in the record array gudtSITZM. The
' caller passes the line index, a column code and the raw text. The column code picks which record
' member gets the converted value. Where gudt項目Data marks the column with intCheck = 1, it also
' picks which lookup or arithmetic check runs. Failures never stop processing here: they set the
' record's mintERR and append a comma-prefixed marker to mstrErr, so one line can collect several
' messages. Some checks read members filled by earlier calls for the same line, so the order in
' which columns are passed matters, and codes 90 to 92 let the caller flag errors directly.
Option Strict Off
Option Explicit On

Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document
Imports GrapeCity.ActiveReports.Document.Section

Imports System.Drawing.Printing

Partial Public Class CsvImportForm
    Inherits System.Windows.Forms.Form

    '=========================================================================================
    '   機能      : CSVデータセット
    '   返り値    : True
    '   機能説明  : CSV該当データ項目をデータ配列へセットし、項目別チェックを行う
    '   引数      : intLine = ループカウント数
    '               intXml  = Xml List項目No
    '               strData = CSV該当データ配列項目
    '=========================================================================================
    Private Function FncCSV_Data_Set(ByVal intLine As Integer, ByVal intXml As Integer, ByVal strData As String) As Boolean
        ' The result is set to True here and never changed, so a caller learns about bad data only
        ' through mintERR and mstrErr on the record, not from the return value.
        FncCSV_Data_Set = True

        Dim strName As String
        Dim intCheck As Integer

        strName = ""
        intCheck = 0

        ' Codes 90 and above are control codes rather than column entries, so they never read
        ' gudt項目Data and keep an empty name and a check flag of 0.
        If intXml < 90 Then
            strName = Trim(gudt項目Data(intXml).strName)
            intCheck = gudt項目Data(intXml).intCheck
        End If

        ' Every branch writes into gudtSITZM(intLine), so intLine must be a valid index of that
        ' array; members set here persist across calls for the same line and later cases read
        ' them.
        With gudtSITZM(intLine)

            '項目別処理
            Select Case intXml
                ' Numeric branches convert the trimmed text with CInt, CLng or CDec, and this
                ' function has no handler, so text that does not convert raises an exception to
                ' the caller instead of setting an error flag. The Select has no Case Else, so a
                ' code with no branch (for example 1, 5 or 7) leaves the record untouched.
                Case 2      '2:処理日付
                    .mintSDATE = CInt(Trim(strData))
                    If intCheck = 1 Then
                        If FncDate_check(.mintSDATE) = False Then
                            .mintERR = 9
                            ' Markers are built as a comma, the column name, then a suffix, so
                            ' with a name of "A" a failed date appends ",A(DATE)" and mstrErr
                            ' starts with a comma once anything is recorded.
                            .mstrErr = .mstrErr & "," & strName & "(DATE)"
                        End If
                    End If
                    ' When gudt項目Data(8).intFlag is 0 this date is also copied into mintDDATE; if
                    ' column 8 is passed after this one, Case 8 overwrites the copy, and if it
                    ' came before, this copy replaces the value it stored.
                    If gudt項目Data(8).intFlag = 0 Then
                        .mintDDATE = .mintSDATE     'デフォルト設定
                    End If
                Case 3      '3:店舗
                    .mintTENPO = CInt(Trim(strData))
                    If intCheck = 1 Then
                        If FncTenpo_Check(.mintTENPO) = False Then
                            .mintERR = 9
                            ' Lookup failures put the rejected value in the marker, so store 15
                            ' with name "A" appends ",A(15)"; range failures elsewhere use "(C)"
                            ' instead.
                            .mstrErr = .mstrErr & "," & strName & "(" & CStr(.mintTENPO) & ")"
                        End If
                    End If
                Case 4      '4:区分
                    .mintKUBN = CInt(Trim(strData))
                    ' This range test and those for codes 16, 17, 18, 57 and 58 run whatever
                    ' intCheck says; here only 1 or 2 pass, so 0 or 3 is recorded as an error.
                    If .mintKUBN = 1 Or .mintKUBN = 2 Then
                        '処理なし
                    Else
                        .mintERR = 9
                        .mstrErr = .mstrErr & "," & strName & "(C)"
                    End If
                Case 6      '6:仕入先コード
                    .mintSIIRE = CInt(Trim(strData))
                    If intCheck = 1 Then
                        If FncSiire_Check(.mintSIIRE) = False Then
                            .mintERR = 9
                            .mstrErr = .mstrErr & "," & strName & "(" & CStr(.mintSIIRE) & ")"
                        End If
                    End If

                Case 8      '8:伝票日付
                    .mintDDATE = CInt(Trim(strData))
                    If intCheck = 1 Then
                        If FncDate_check(.mintDDATE) = False Then
                            .mintERR = 9
                            .mstrErr = .mstrErr & "," & strName & "(DATE)"
                        End If
                    End If

                Case 9      '9:伝票番号
                    .mintDENP = CInt(Trim(strData))
                Case 10     '10:行
                    .mintGYO = CInt(Trim(strData))
                Case 12     '12:担当者CD
                    .mlngTANTO = CLng(Trim(strData))
                    If intCheck = 1 Then
                        If FncTanto_Check(.mlngTANTO) = False Then
                            ' From this code on, failures store gintERRType in mintERR, while
                            ' codes 2, 3, 4, 6, 8 and 92 store 9; each failure overwrites mintERR,
                            ' so the last failing column decides its final value while mstrErr
                            ' keeps every marker.
                            .mintERR = gintERRType
                            .mstrErr = .mstrErr & "," & strName & "(" & CStr(.mlngTANTO) & ")"
                        End If
                    End If

                Case 13      '13:メーカー
                    .mintMaker = CInt(Trim(strData))
                    If intCheck = 1 Then
                        If FncMaker_Check(.mintMaker) = False Then
                            .mintERR = gintERRType
                            .mstrErr = .mstrErr & "," & strName & "(" & CStr(.mintMaker) & ")"
                        End If
                    End If

                Case 14      '14:部門
                    .mintBUMON = CInt(Trim(strData))
                    If intCheck = 1 Then
                        If FncBumon_Check(.mintBUMON) = False Then
                            .mintERR = gintERRType
                            .mstrErr = .mstrErr & "," & strName & "(" & CStr(.mintBUMON) & ")"
                        End If
                    End If

                Case 15     '15:JAN
                    .mlngJAN = CLng(Trim(strData))  'Janが数値のみの場合レコードのJanに反映
                    ' A JAN of 0 or less skips both the JAN check and the product lookup, leaving
                    ' the record without an error for this column.
                    If .mlngJAN > 0 Then
                        gobjJan.mlngInJAN = .mlngJAN
                        ' The JAN check on gobjJan runs regardless of intCheck; only the product
                        ' lookup that follows is gated by intCheck, so a bad JAN is always
                        ' recorded but an unknown product only when checking is enabled.
                        If gobjJan.fncＪＡＮ_Chk() = False Then
                            .mintERR = gintERRType
                            .mstrErr = .mstrErr & "," & strName & "(" & CStr(.mlngJAN) & ")"
                        Else
                            ' gobjSyohn is shared state whose properties are overwritten on each
                            ' call; the lookup uses mintTENPO as it stands now, so the store code
                            ' only counts if column 3 was passed earlier for this line, otherwise
                            ' whatever mintTENPO already held is used.
                            gobjSyohn.mintKaisya = gintIni会社
                            gobjSyohn.mintTenpo = .mintTENPO
                            gobjSyohn.mlngCd = .mlngJAN
                            If gobjSyohn.fncSyohn_Check() = False Then
                                If intCheck = 1 Then
                                    .mintERR = gintERRType
                                    .mstrErr = .mstrErr & "," & strName & "(" & CStr(.mlngJAN) & ")"
                                End If
                            End If
                        End If
                    End If
                Case 16      '16:特売
                    '0 OR 1のみ
                    .mintTOKUBAI = CInt(Trim(strData))
                    If .mintTOKUBAI = 0 Or .mintTOKUBAI = 1 Then
                        '処理なし
                    Else
                        .mintERR = gintERRType
                        .mstrErr = .mstrErr & "," & strName & "(C)"
                    End If
                Case 17      '17:発注
                    '0 OR 1 OR 2のみ
                    .mintHAHOU = CInt(Trim(strData))
                    If .mintHAHOU = 0 Or .mintHAHOU = 1 Or .mintHAHOU = 2 Then
                        '処理なし
                    Else
                        .mintERR = gintERRType
                        .mstrErr = .mstrErr & "," & strName & "(C)"
                    End If
                Case 18      '18:委託
                    '0 OR 1
                    .mintITAK = CInt(Trim(strData))
                    If .mintITAK = 0 Or .mintITAK = 1 Then
                        '処理なし
                    Else
                        .mintERR = gintERRType
                        .mstrErr = .mstrErr & "," & strName & "(C)"
                    End If
                Case 20      '20:個数
                    ' Quantity is a factor in every total check of codes 27 to 32, so it must be
                    ' passed before those columns.
                    .mdecKOSU = CDec(Trim(strData))
                Case 21      '21:原価税抜
                    .mdecDKIN = CDec(Trim(strData))
                Case 22      '22:原価税込
                    .mdecDKINS = CDec(Trim(strData))
                Case 23      '23:原価入力
                    .mdecDKINN = CDec(Trim(strData))
                Case 24      '24:売価税抜
                    .mdecUKIN = CDec(Trim(strData))
                Case 25      '25:売価税込
                    .mdecUKINS = CDec(Trim(strData))
                Case 26      '26:売価入力
                    .mdecUKINN = CDec(Trim(strData))
                Case 27      '27:原価合計税抜
                    .mdecDKEI = CDec(Trim(strData))
                    If intCheck = 1 Then
                        ' The total must equal quantity times unit price exactly in Decimal
                        ' arithmetic with no rounding: with mdecKOSU 3 and mdecDKIN 120.5 only
                        ' 361.5 (or 361.50) passes and 361 fails. Both factors come from codes 20
                        ' and 21, so those columns must be passed before this one or the product
                        ' uses earlier values.
                        If (.mdecKOSU * .mdecDKIN) <> .mdecDKEI Then
                            .mintERR = gintERRType
                            .mstrErr = .mstrErr & "," & strName & "(C)"
                        End If
                    End If
                Case 28      '28:原価合計税込
                    .mdecDKEIS = CDec(Trim(strData))
                    If intCheck = 1 Then
                        ' Same exact test, against the cost price with tax.
                        If (.mdecKOSU * .mdecDKINS) <> .mdecDKEIS Then
                            .mintERR = gintERRType
                            .mstrErr = .mstrErr & "," & strName & "(C)"
                        End If
                    End If
                Case 29      '29:原価合計入力
                    .mdecDKEIN = CDec(Trim(strData))
                    If intCheck = 1 Then
                        ' Same exact test, against the entered cost price.
                        If (.mdecKOSU * .mdecDKINN) <> .mdecDKEIN Then
                            .mintERR = gintERRType
                            .mstrErr = .mstrErr & "," & strName & "(C)"
                        End If
                    End If
                Case 30      '30:売価合計税抜
                    .mdecUKEI = CDec(Trim(strData))
                    If intCheck = 1 Then
                        ' Same exact test, against the selling price.
                        If (.mdecKOSU * .mdecUKIN) <> .mdecUKEI Then
                            .mintERR = gintERRType
                            .mstrErr = .mstrErr & "," & strName & "(C)"
                        End If
                    End If
                Case 31      '31:売価合計税込
                    .mdecUKEIS = CDec(Trim(strData))
                    If intCheck = 1 Then
                        ' Same exact test, against the selling price with tax.
                        If (.mdecKOSU * .mdecUKINS) <> .mdecUKEIS Then
                            .mintERR = gintERRType
                            .mstrErr = .mstrErr & "," & strName & "(C)"
                        End If
                    End If
                Case 32      '32:売価合計入力
                    .mdecUKEIN = CDec(Trim(strData))
                    If intCheck = 1 Then
                        ' Same exact test, against the entered selling price.
                        If (.mdecKOSU * .mdecUKINN) <> .mdecUKEIN Then
                            .mintERR = gintERRType
                            .mstrErr = .mstrErr & "," & strName & "(C)"
                        End If
                    End If
                Case 41      '41:品番
                    ' Text columns such as this one are stored trimmed with no conversion, so they
                    ' cannot raise a conversion error.
                    .mstrHINBAN = Trim(strData)

                Case 42      '42:カラー
                    .mintCOLONO = CInt(Trim(strData))
                    If intCheck = 1 Then
                        ' Codes 42, 43 and 44 share FncSName_Check and differ only by the first
                        ' argument, 8, 6 or 3, passed alongside the value.
                        If FncSName_Check(8, .mintCOLONO) = False Then
                            .mintERR = gintERRType
                            .mstrErr = .mstrErr & "," & strName & "(" & CStr(.mintCOLONO) & ")"
                        End If
                    End If
                Case 43      '43サイズ
                    .mintSIZENO = CInt(Trim(strData))
                    If intCheck = 1 Then
                        If FncSName_Check(6, .mintSIZENO) = False Then
                            .mintERR = gintERRType
                            .mstrErr = .mstrErr & "," & strName & "(" & CStr(.mintSIZENO) & ")"
                        End If
                    End If
                Case 44      '44:季節
                    .mintKISETU = CInt(Trim(strData))
                    If intCheck = 1 Then
                        If FncSName_Check(3, .mintKISETU) = False Then
                            .mintERR = gintERRType
                            .mstrErr = .mstrErr & "," & strName & "(" & CStr(.mintKISETU) & ")"
                        End If
                    End If
                Case 54      '54:帳合先
                    .mintTYOUAI = CInt(Trim(strData))
                    If intCheck = 1 Then
                        ' The account supplier is checked with the same lookup as the supplier code
                        ' in Case 6.
                        If FncSiire_Check(.mintTYOUAI) = False Then
                            .mintERR = gintERRType
                            .mstrErr = .mstrErr & "," & strName & "(" & CStr(.mintTYOUAI) & ")"
                        End If
                    End If
                Case 55      '55:カラー名称
                    .mstrCOLOR = Trim(strData)
                Case 56      '56:サイズ名称
                    .mstrSSIZE = Trim(strData)
                Case 57      '57:課税区分
                    .mintTAXKUBN = CInt(Trim(strData))
                    ' Accepted values are 0, 1, 2 and 9; anything else, such as 3, appends "(C)".
                    If .mintTAXKUBN = 0 Or .mintTAXKUBN = 1 Or .mintTAXKUBN = 2 Or .mintTAXKUBN = 9 Then
                        '処理なし
                    Else
                        .mintERR = gintERRType
                        .mstrErr = .mstrErr & "," & strName & "(C)"
                    End If
                Case 58      '58:在庫更新
                    '0 OR 1のみ
                    .mintZKOUSIN = CInt(Trim(strData))
                    If .mintZKOUSIN = 0 Or .mintZKOUSIN = 1 Then
                        '処理なし
                    Else
                        .mintERR = gintERRType
                        .mstrErr = .mstrErr & "," & strName & "(C)"
                    End If
                Case 59      '59:値引
                    ' Amounts from code 59 to 69 are stored without any check, even when intCheck
                    ' is 1 for the column.
                    .mdecNEBIK = CDec(Trim(strData))
                Case 60      '60:送料
                    .mdecSORYO = CDec(Trim(strData))
                Case 61      '61:内税額
                    .mdecTAXKIN = CDec(Trim(strData))
                Case 62      '62:％歩積み
                    .mdecBUDUMI_P = CDec(Trim(strData))
                Case 63      '63:金額歩積み
                    .mdecBUDUMI_KIN = CDec(Trim(strData))
                Case 64      '64:素原価税抜
                    .mdecSDKIN = CDec(Trim(strData))
                Case 65      '65:素原価税込
                    .mdecSDKINS = CDec(Trim(strData))
                Case 66      '66:素原価入力
                    .mdecSDKINN = CDec(Trim(strData))
                Case 67      '67:素原価合計税抜
                    .mdecSDKEI = CDec(Trim(strData))
                Case 68      '68:素原価合計税込
                    .mdecSDKEIS = CDec(Trim(strData))
                Case 69      '69:素原価合計入力
                    .mdecSDKEIN = CDec(Trim(strData))

                Case 90      'エラーフラグ
                    ' Code 90 only raises the flag and leaves mstrErr as is; the caller can pair
                    ' it with code 91 to add text.
                    .mintERR = gintERRType

                Case 91      'エラーコメント

                    ' The text is appended untrimmed after a comma, unlike column branches, which
                    ' append a column name and suffix.
                    .mstrErr = .mstrErr & "," & strData

                Case 92      'エラーフラグセット

                    ' Code 92 sets the fixed value 9 rather than gintERRType, the same value used
                    ' by the date, store, division and supplier checks.
                    .mintERR = 9

            End Select
        End With
    End Function
End Class
