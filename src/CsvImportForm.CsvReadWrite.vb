' Imports and validates a CSV file of rows, then writes the rows that failed validation to a CSV
' file. FncCSV読込処理 closes the held read lock and checks each data line's dates against the lock
' range in Fnc入力禁止日チェック処理. It then parses every line through FncCSV読込処理_GO and FncCSV_Data_処理 into
' the shared gudtSITZM array and the OK/error counters. ExportCsv later reads that same array and
' writes a heading line, a title row and one row per failed record through gobjCommDB. Both paths
' report progress through CntFP, setting mcntFPintPbar before each cntsubFP_Disp(6) call.
Imports System.IO
Imports System.Text

Partial Public Class CsvImportForm
    Inherits System.Windows.Forms.Form

#Region "ＣＳＶ書き出し処理 "
    ''' <summary>
    ''' Asks gobjCommDB to run its save step first, then acts on mintCSV_Write_Status. Only status 0
    ''' leads to writing, in the order heading, titles, items. Statuses 1, 2 and any other value
    ''' each show a different message and write nothing.
    ''' </summary>
    Private Sub ExportCsv()
        Dim objCommDB As clsCommDB.mclsCommDB
        Dim bolRtn As Boolean
        Dim strSAVE As String
        Dim intFlag As Integer

        objCommDB = gobjCommDB
        If objCommDB.FncGET_MSG(26, 26) = True Then CntFP.mcntFPstrMsg = objCommDB.mstrMsg_1
        objCommDB = Nothing
        CntFP.cntsubFP_Disp(5)

        ' Both full-width and half-width spaces are stripped from the header title, so the dialog
        ' title and the default file name contain no spaces.
        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＣＳＶ書出し"
        ' When gintIniCSV_WRITE_Last is 1, the folder used by the last successful export is
        ' offered. Any other value falls back to the configured path.
        If gintIniCSV_WRITE_Last = 1 Then
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATHLast
        Else
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATH
        End If
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".csv"
        gobjCommDB.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".CSV"
        gobjCommDB.pfcCSV_Write_Main()
        strSAVE = gobjCommDB.mstrCSV_Write_File_Name
        intFlag = gobjCommDB.mintCSV_Write_Status
        If intFlag = 0 Then
            bolRtn = fncCSV_Write_Head()
            If bolRtn Then
                bolRtn = fncCSV_Write_Item()
                If bolRtn Then
                    objCommDB = gobjCommDB
                    If objCommDB.FncGET_MSG(27, 27) = True Then CntFP.mcntFPstrMsg = objCommDB.mstrMsg_1
                    objCommDB = Nothing
                    CntFP.cntsubFP_Disp(5)
                    ' Saved only after every item row was written, so a failed export does not
                    ' change the remembered folder.
                    gstrIniCSV_WRITE_PATHLast = gobjCommDB.mstrCSV_Write_Path
                End If
            End If
        ElseIf (intFlag = 1) Then
            objCommDB = gobjCommDB
            If objCommDB.FncGET_MSG(21, 21) = True Then CntFP.mcntFPstrMsg = objCommDB.mstrMsg_1
            CntFP.cntsubFP_Disp(5)
            objCommDB = Nothing
        ElseIf (intFlag = 2) Then
            objCommDB = gobjCommDB
            If objCommDB.FncGET_MSG(23, 23) = True Then CntFP.mcntFPstrMsg = objCommDB.mstrMsg_1
            CntFP.cntsubFP_Disp(5)
            objCommDB = Nothing
        Else
            objCommDB = gobjCommDB
            If objCommDB.FncGET_MSG(20, 20) = True Then CntFP.mcntFPstrMsg = objCommDB.mstrMsg_1
            CntFP.cntsubFP_Disp(5)
            objCommDB = Nothing
        End If
    End Sub

#End Region

#Region "ＣＳＶ書き出し関連 ｜ＣＳＶ項目名書き込み処理 "
    ''' <summary>
    ''' The first write passes False as the second argument, and every later write in this file
    ''' passes True. This call therefore has to come before the title and item writes.
    ''' </summary>
    Private Function fncCSV_Write_Head() As Boolean
        Dim strCSVData As String
        Dim objCommDB As clsCommDB.mclsCommDB
        Dim bolRtn As Boolean

        ' The heading line is the space-stripped title followed by the program ID in brackets, and
        ' it ends with its own CrLf.
        strCSVData = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(" & gstrPGMID & ")" & vbCrLf
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, False, strCSVData) Then
            bolRtn = fncCSV_Write_Title()
            If bolRtn = True Then
                fncCSV_Write_Head = True
            Else 'ERROR
                fncCSV_Write_Head = False
            End If
        Else 'ERROR
            objCommDB = gobjCommDB
            If objCommDB.FncGET_MSG(20, 20) = True Then MsgBox(objCommDB.mstrMsg_1)
            objCommDB = Nothing
            Return False
        End If
    End Function

#End Region

#Region "ＣＳＶ書き出し関連 ｜ＣＳＶ項目タイトル記入 "
    ''' <summary>
    ''' Builds one row from the eight header names in element 0 of gudt帳票ヘッダー項目Data. Every name is
    ''' followed by a comma, so the row ends with a trailing comma.
    ''' </summary>
    Private Function fncCSV_Write_Title() As Boolean
        Dim blnRtn As Boolean
        Dim strCSVData As String
        Dim objCommDB As clsCommDB.mclsCommDB

        strCSVData = ""
        With gudt帳票ヘッダー項目Data(0)
            strCSVData = strCSVData + .mstrHeaderNm1 & ","
            strCSVData = strCSVData + .mstrHeaderNm2 & ","
            strCSVData = strCSVData + .mstrHeaderNm3 & ","
            strCSVData = strCSVData + .mstrHeaderNm4 & ","
            strCSVData = strCSVData + .mstrHeaderNm5 & ","
            strCSVData = strCSVData + .mstrHeaderNm6 & ","
            strCSVData = strCSVData + .mstrHeaderNm7 & ","
            strCSVData = strCSVData + .mstrHeaderNm8 & ","

        End With

        blnRtn = gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strCSVData)
        If blnRtn = True Then
            fncCSV_Write_Title = True
        Else 'ERROR
            objCommDB = gobjCommDB
            If objCommDB.FncGET_MSG(20, 20) = True Then MsgBox(objCommDB.mstrMsg_1)
            objCommDB = Nothing
            Return False
        End If
    End Function

#End Region

#Region "ＣＳＶ書き出し項目 "
    ''' <summary>
    ''' Skips records whose mintERR is 0 and writes one row for each other record, stopping at the
    ''' first failed write. Element 0 of gudtSITZM is never written, because the reader fills data
    ''' lines from index 1.
    ''' </summary>
    Private Function fncCSV_Write_Item() As Boolean
        Dim strCSVData As String
        Dim i As Integer
        Dim blnRtn As Boolean

        fncCSV_Write_Item = True
        ' The progress maximum is the upper bound of gudtSITZM, which equals the number of data
        ' lines read.
        CntFP.mcntFPintPbar(0) = UBound(gudtSITZM)
        CntFP.mcntFPintPbar(1) = 0
        CntFP.cntsubFP_Disp(6)
        For i = 1 To UBound(gudtSITZM)
            With gudtSITZM(i)

                strCSVData = ""
                If .mintERR = 0 Then
                Else
                    strCSVData = strCSVData + Format(i, "#0") & ","
                    strCSVData = strCSVData + Format(.mintSDATE, "#0") & ","
                    strCSVData = strCSVData + Format(.mintTENPO, "#0") & ","
                    strCSVData = strCSVData + Format(.mintSIIRE, "#0") & ","
                    strCSVData = strCSVData + Format(.mintDENP, "#0") & ","
                    strCSVData = strCSVData + Format(.mintGYO, "#0") & ","
                    strCSVData = strCSVData + Format(.mlngJAN, "#0") & ","
                    ' A mintERR of 9 is labelled 未処理エラー; every other non-zero value is labelled
                    ' 処理エラー.
                    If .mintERR = 9 Then
                        strCSVData = strCSVData & "未処理エラー" & ","
                    Else
                        strCSVData = strCSVData & "処理エラー" & ","
                    End If
                    ' Each row holds nine values: the record index, six numeric fields, the status
                    ' text and the error text, and it ends with a trailing comma.
                    strCSVData = strCSVData + .mstrErr & ","
                    blnRtn = FncCSV_Write(strCSVData)
                    If blnRtn = False Then
                        fncCSV_Write_Item = False
                        Exit Function
                    End If
                    CntFP.mcntFPintPbar(1) = i
                    CntFP.cntsubFP_Disp(6)
                End If
            End With
        Next i
        ' When the For loop ends, i is one past the upper bound, so i - 1 sets the bar to full.
        ' With no data lines the upper bound is 0, the loop never runs, and the bar is set to 1 -
        ' 1 = 0.
        CntFP.mcntFPintPbar(1) = i - 1
        CntFP.cntsubFP_Disp(6)
        CntFP.Refresh()
    End Function

#End Region

#Region "ＣＳＶデータ書き込み入処理 "
    ''' <summary>
    ''' Appends one row. On failure it shows the message fetched for ID 20 and returns False, which
    ''' makes fncCSV_Write_Item stop.
    ''' </summary>
    Private Function FncCSV_Write(ByVal strData As String) As Boolean
        Dim objCommDB As clsCommDB.mclsCommDB
        Dim blnRtn As Boolean

        FncCSV_Write = True
        blnRtn = gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strData)
        If blnRtn = True Then
        Else 'ERROR
            objCommDB = gobjCommDB
            If objCommDB.FncGET_MSG(20, 20) = True Then MsgBox(objCommDB.mstrMsg_1)
            objCommDB = Nothing
            Return False
        End If
    End Function
#End Region

#Region "ＣＳＶ読込処理 "
    ''' <summary>
    ''' Runs the whole import and returns False if the file check fails or a line falls outside the
    ''' lock range. The return value of FncCSV読込処理_GO does not affect the result.
    ''' </summary>
    Private Function FncCSV読込処理() As Boolean
        Dim blnRtn As Boolean
        Dim blnRtn2 As Boolean = True
        Dim strMessage As String
        Dim strMessage1 As String
        Dim dtmLockDate As Date
        CntFP.mcntFPstrMsg = "ＣＳＶファイル読込処理中です。"
        CntFP.cntsubFP_Disp(5)
        CntFP.Refresh()
        gobjCommDB.psbログ出力("読込処理開始しました。")
        ' The radio button sets gintERRType to 9 when checked and to 1 otherwise. The global is
        ' set here before any line is parsed.
        If rbnERROff.Checked = True Then
            gintERRType = 9
        Else
            gintERRType = 1
        End If

        gdtbDenpGyo.Clear()

        If FncFile_Check() = True Then
            '読込ファイルクローズ
            Fs_READ.Close()
            gblnRead_File_Lock = False

            If Fnc入力禁止日チェック処理() = False Then
                strMessage = gintLockDate
                ' gintLockDate is taken as eight digits, split into year, month and day at offsets
                ' 4 and 6. A value with fewer than eight characters makes Substring throw.
                strMessage1 = strMessage.Substring(0, 4) & "/" & strMessage.Substring(4, 2) & "/" & strMessage.Substring(6, 2)
                dtmLockDate = CDate(strMessage1)
                ' One day is added to the lock date because FncDate_check rejects a date equal to
                ' it. The message therefore shows exactly the accepted range, from the day after
                ' the lock date through gintLockDateEnd.
                strMessage = dtmLockDate.AddDays(1)
                strMessage1 = "仕入ロック日 " & strMessage & " ～ " & Format(gintLockDateEnd, "0000/00/00") & " 以外のデータが含まれています。取り込みできません。"

                MessageBox.Show(strMessage1, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)


                gobjCommDB.psbログ出力("仕入ロック日 " & strMessage & " ～ " & Format(gintLockDateEnd, "0000/00/00") & " 以外のデータが含まれています。")
                blnRtn2 = False
                GoTo PROCESS_EXIT
            End If
            blnRtn = FncCSV読込処理_GO()

            OkCountLabel.Text = Format(gintOK_Co, "#0")
            lblOKNG_Co.Text = Format(gintOKNG_Co, "#0")
            NgCountLabel.Text = Format(gintNG_Co, "#0")

            gobjCommDB.psbログ出力("読込処理正常件数 ," & Format(gintOK_Co, "#0") & "件")
            gobjCommDB.psbログ出力("読込処理処理エラー件数 ," & Format(gintOKNG_Co, "#0") & "件")
            gobjCommDB.psbログ出力("読込処理未処理エラー件数 ," & Format(gintNG_Co, "#0") & "件")

            ' After a successful pass the file is reopened ReadWrite and gblnRead_File_Lock is set
            ' again, so the file stays locked while the form is open.
            Fs_READ = File.Open(gstrReadFile, FileMode.Open, FileAccess.ReadWrite)
            gblnRead_File_Lock = True
        Else
            ' When the file check fails, each of the three streams is closed only if its lock flag
            ' says it is held, and then the flag is cleared.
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
            blnRtn2 = False
        End If
        CntFP.mcntFPstrMsg = ""
        CntFP.cntsubFP_Disp(5)
        CntFP.Refresh()
PROCESS_EXIT:
        Return blnRtn2
    End Function


    Private Function Fnc入力禁止日チェック処理() As Boolean
        Dim objFile As StreamReader
        Dim strStr As String
        Dim intCnt As Integer
        Dim blnRtn As Boolean

        Fnc入力禁止日チェック処理 = True

        objFile = New StreamReader(gstrReadFile, System.Text.Encoding.Default)
        intCnt = 0
        Do Until objFile.Peek() = -1

            strStr = objFile.ReadLine               '1行読込
            intCnt = intCnt + 1
            If intCnt = 1 Then
                If gint1LineFlag + gint2LineFlag = 0 Then
                    blnRtn = FncDate_check(strStr)
                    If blnRtn = False Then
                        Fnc入力禁止日チェック処理 = False
                    End If
                End If
            ElseIf intCnt = 2 Then
                If gint1LineFlag + gint2LineFlag <= 1 Then
                    blnRtn = FncDate_check(strStr)
                    If blnRtn = False Then
                        Fnc入力禁止日チェック処理 = False
                    End If
                End If
            ElseIf intCnt > 2 Then
                blnRtn = FncDate_check(strStr)
                If blnRtn = False Then
                    Fnc入力禁止日チェック処理 = False
                End If
            End If
            If Fnc入力禁止日チェック処理 = False Then
                Exit Do
            End If
        Loop
        objFile.Close()

    End Function


    ''' <summary>
    ''' Checks two date columns, those of definitions 2 and 8, against the lock range. Each check
    ''' runs only when its column is mapped (intColam not 0), the line has that many fields, its
    ''' enable flag is False and gintLockDate is positive. intColam is 1-based, so an intColam of 3
    ''' needs at least three fields and reads astrline(2).
    ''' </summary>
    Private Function FncDate_check(ByVal strData As String) As Boolean
        Dim astrline() As String
        Dim ex As Exception

        FncDate_check = True
        Try

            '読込レコードの初期処理
            astrline = Split(strData, ",")

            ''''''''''''''''''''''''''''''''''''''''''''
            '仕入先'伝票番号'行Ｎｏ'チェック
            ''''''''''''''''''''''''''''''''''''''''''''

            If gudt項目Data(2).intColam <> 0 And astrline.Length >= gudt項目Data(2).intColam Then
                If gblnEnableLockDate_SDate = False And gintLockDate > 0 Then
                    ' The range excludes gintLockDate itself and includes gintLockDateEnd. A blank
                    ' or non-numeric field gives Val 0, which is at or below any positive lock
                    ' date and so fails. A value too large for CInt throws, and the Catch also
                    ' returns False.
                    If CInt(Val(astrline(gudt項目Data(2).intColam - 1))) <= gintLockDate Or CInt(Val(astrline(gudt項目Data(2).intColam - 1))) > gintLockDateEnd Then
                        FncDate_check = False
                    End If
                End If
            End If
            If gudt項目Data(8).intColam <> 0 And astrline.Length >= gudt項目Data(8).intColam Then
                If gblnEnableLockDate_DDate = False And gintLockDate > 0 Then
                    If CInt(Val(astrline(gudt項目Data(8).intColam - 1))) <= gintLockDate Or CInt(Val(astrline(gudt項目Data(8).intColam - 1))) > gintLockDateEnd Then
                        FncDate_check = False
                    End If
                End If
            End If
        Catch ex
            FncDate_check = False
        End Try

    End Function

    ''' <summary>
    ''' Reads the file again, counting physical lines in i and data lines in intLine. intLine is the
    ''' index passed to FncCSV_Data_処理, so gudtSITZM(n) holds the n-th data line. Counters and the
    ''' array are reset at the start, so each call starts from zero.
    ''' </summary>
    Private Function FncCSV読込処理_GO() As Boolean
        Dim objFile As StreamReader
        Dim strStr As String
        Dim astrLine() As String
        Dim i As Integer
        Dim intLine As Integer


        FncCSV読込処理_GO = True
        objFile = New StreamReader(gstrReadFile, System.Text.Encoding.Default)
        intLine = 0
        i = 0
        gintOK_Co = 0
        gintOKNG_Co = 0
        gintNG_Co = 0
        intLine = 0
        ReDim gudtSITZM(0)

        ' The progress maximum comes from the text of lblRead_Co, converted implicitly to an
        ' integer.
        CntFP.mcntFPintPbar(0) = Trim(lblRead_Co.Text)
        CntFP.mcntFPintPbar(1) = 0
        CntFP.cntsubFP_Disp(6)
        CntFP.Refresh()

        Do Until objFile.Peek() = -1
            strStr = objFile.ReadLine               '1行読込
            '読込レコードの初期処理
            astrLine = Split(strStr, ",")


            i = i + 1
            'ヘッダーを判断
            If i = 1 Then

                If gint1LineFlag > 0 And i = 1 And gstr種別 <> "" Then
                    If Trim(astrLine(0)) = Trim(gstr種別) Then
                    Else
                        MsgBox("ファイルの種別が違います。")
                        FncCSV読込処理_GO = False
                        Exit Do
                    End If
                End If
                If gint1LineFlag > 0 Or gint2LineFlag > 0 Then

                Else

                    intLine = intLine + 1
                    'ファイル以下部分の読込処理
                    If FncCSV_Data_処理(strStr, intLine) = False Then
                    End If

                End If

            End If
            If i = 2 Then
                'ヘッダーを判断
                If gint1LineFlag > 0 And gint2LineFlag > 0 Then

                Else
                    intLine = intLine + 1
                    'ファイル以下部分の読込処理
                    If FncCSV_Data_処理(strStr, intLine) = False Then
                    End If
                End If
            End If
            If i > 2 Then
                intLine = intLine + 1
                'ファイル以下部分の読込処理
                If FncCSV_Data_処理(strStr, intLine) = False Then
                End If
            End If

            ' The count labels are repainted every 100 data lines. Because 0 Mod 100 is also 0,
            ' this also happens on header lines read before the first data line.
            If intLine Mod 100 = 0 Then
                OkCountLabel.Text = Format(gintOK_Co, "#,##0")
                lblOKNG_Co.Text = Format(gintOKNG_Co, "#,##0")
                NgCountLabel.Text = Format(gintNG_Co, "#,##0")
                OkCountLabel.Refresh()
                lblOKNG_Co.Refresh()
                NgCountLabel.Refresh()
            End If
            CntFP.mcntFPintPbar(1) = intLine
            CntFP.cntsubFP_Disp(6)

        Loop
        objFile.Close()

        OkCountLabel.Text = Format(gintOK_Co, "#,##0")
        lblOKNG_Co.Text = Format(gintOKNG_Co, "#,##0")
        NgCountLabel.Text = Format(gintNG_Co, "#,##0")
        OkCountLabel.Refresh()
        lblOKNG_Co.Refresh()
        NgCountLabel.Refresh()


    End Function

    ''' <summary>
    ''' Grows gudtSITZM to intLine, parses the fields by column, and then sorts the record into one
    ''' of the three counters by mintERR. Only records with mintERR 0 go through the lookup and
    ''' calculation subs.
    ''' </summary>
    Private Function FncCSV_Data_処理(ByVal strData As String, ByVal intLine As Integer) As Boolean
        Dim aryCsvLine() As String      'CSVレコードを","毎に分割して入れる配列
        Dim intXml As Integer
        Dim i As Integer


        FncCSV_Data_処理 = True


        ReDim Preserve gudtSITZM(intLine)    '配列数
        aryCsvLine = Split(strData, ",")

        ' A line with fewer fields than gintMax_SITZMcolam is marked through entries 92 and 91,
        ' with the field count in the text. None of its columns are parsed.
        If aryCsvLine.Length < gintMax_SITZMcolam Then
            Call FncCSV_Data_Set(intLine, 92, "9")
            Call FncCSV_Data_Set(intLine, 91, "全体長(" & aryCsvLine.Length & ")")
            FncCSV_Data_処理 = False
        Else
            ' mintSIIRE gets the fixed value before the columns are parsed.
            gudtSITZM(intLine).mintSIIRE = gintKoteiSiire

            ' For each column position, all definitions from 2 to 150 are scanned, and every
            ' active one (intFlag 1) mapped to that 1-based column receives the field with double
            ' quotes removed. The first field that fails validation stops both loops, so only the
            ' first error on a line is recorded.
            For i = 0 To gintMax_SITZMcolam - 1
                For intXml = 2 To 150
                    If gudt項目Data(intXml).intFlag = 1 Then
                        If gudt項目Data(intXml).intColam = i + 1 Then
                            '値が取得できない場合False返し（既に箇所を書き込み済み）
                            If FncCSV_Data_Check_Main(intLine, intXml, Replace(aryCsvLine(i), """", "")) = False Then
                                FncCSV_Data_処理 = False
                                Exit For
                            End If
                        End If
                    End If
                Next intXml
                If FncCSV_Data_処理 = False Then
                    Exit For
                End If
            Next i
        End If
        With gudtSITZM(intLine)
            ' The line-number check runs when gintInsert_Gyo_Type is 1, even for a line that
            ' already failed earlier. It uses whatever mintSIIRE, mintDENP and mintGYO are set on
            ' the record at this point.
            If gintInsert_Gyo_Type = 1 Then
                If FncGyo_Check_Main(.mintSIIRE, .mintDENP, .mintGYO) = False Then
                    '値が取得できない場合False返し（既に箇所を書き込み済み）
                    Call FncCSV_Data_Set(intLine, 92, "9")
                    Call FncCSV_Data_Set(intLine, 91, Format(.mintSIIRE, "0") & ":[" & Format(.mintDENP, "0") & "-" & Format(.mintGYO, "0") & "](GYO)")
                End If
            End If
        End With

        If gudtSITZM(intLine).mintERR = 0 Then
            ' subSyohn_Data_Set may set flags 62 and 63 for this line; the definition's values are
            ' put back once subDKINUKIN_SYORI has read them.
            Dim intFlag62 As Integer = gudt項目Data(62).intFlag
            Dim intFlag63 As Integer = gudt項目Data(63).intFlag
            Call subSyohn_Data_GET(intLine)
            If gudtSITZM(intLine).mintTAXKUBN = 9 Then
                Call subBUMON_Data_GET(intLine)
            End If
            Call subSIIRE_Data_GET(intLine)
            Call subDKINUKIN_SYORI(intLine)
            gudt項目Data(62).intFlag = intFlag62
            gudt項目Data(63).intFlag = intFlag63
            gintOK_Co = gintOK_Co + 1
        ElseIf (gudtSITZM(intLine).mintERR = 1) Then
            gintOKNG_Co = gintOKNG_Co + 1
        Else
            gintNG_Co = gintNG_Co + 1
        End If
    End Function

    ''' <summary>
    ''' Validates one field against its definition in the order numeric, zero, byte length. The
    ''' first failing test records the definition name with the suffix (N), (Z) or (B) through
    ''' entries 90 and 91 and returns False. Only a field that passes all three is stored under its
    ''' own definition.
    ''' </summary>
    Private Function FncCSV_Data_Check_Main(ByVal intLine As Integer, ByVal intXml As Integer, ByVal strData As String) As Boolean
        Dim blnRtn As Boolean

        FncCSV_Data_Check_Main = True

        Dim strName As String = Trim(gudt項目Data(intXml).strName)
        Dim intNumeric As Integer = gudt項目Data(intXml).intNumeric
        Dim intZero As Integer = gudt項目Data(intXml).intZero
        Dim intByte As Integer = gudt項目Data(intXml).intByte

        ' Comparing a String with Nothing is also true for an empty string. An empty field
        ' therefore becomes " " for text and "0" for numbers. For example, an empty numeric field
        ' whose intZero is 1 becomes "0" and then fails the zero test.
        If strData = Nothing Then
            If intNumeric = 0 Then
                strData = " "
            Else
                strData = "0"
            End If
        End If


        blnRtn = FncNumeric_check(strData, intNumeric)
        If blnRtn = True Then

            blnRtn = FncZero_check(strData, intZero, intNumeric)
            If blnRtn = True Then

                If FncByte_check(strData, intByte, intNumeric) = True Then

                    Call FncCSV_Data_Set(intLine, intXml, strData)
                Else
                    Call FncCSV_Data_Set(intLine, 90, "1")
                    Call FncCSV_Data_Set(intLine, 91, strName & "(B)")
                    FncCSV_Data_Check_Main = False
                End If
            Else

                Call FncCSV_Data_Set(intLine, 90, "1")
                Call FncCSV_Data_Set(intLine, 91, strName & "(Z)")
                FncCSV_Data_Check_Main = False
            End If
        Else

            Call FncCSV_Data_Set(intLine, 90, "1")
            Call FncCSV_Data_Set(intLine, 91, strName & "(N)")
            FncCSV_Data_Check_Main = False
        End If

    End Function

    Private Function FncNumeric_check(ByVal strData As String, ByVal intNumeric As Integer) As Boolean
        FncNumeric_check = True

        ' Only numeric definitions (intNumeric 1) are tested; any text passes for other
        ' definitions.
        If intNumeric = 1 Then
            If IsNumeric(strData) Then
            Else
                FncNumeric_check = False
            End If
        End If
    End Function

    Private Function FncZero_check(ByVal strData As String, ByVal intZero As Integer, ByVal intNumeric As Integer) As Boolean
        FncZero_check = True

        If intNumeric = 1 Then  '数値
            If intZero = 1 Then 'ゼロなし
                ' Reached only after the numeric test has passed, so CDec has a numeric string.
                ' Both "0" and "0.00" equal zero and are rejected.
                If CDec(strData) = 0 Then
                    FncZero_check = False
                End If
            End If
        End If

    End Function

    Private Function FncByte_check(ByVal strData As String, ByVal intByte As Integer, ByVal intnumeric As Integer) As Boolean
        Dim intDataByte As Integer
        Dim iKeta As Long


        FncByte_check = True

        If intnumeric = 0 Then
            ' For text, the limit is in Shift_JIS bytes, where each full-width character counts as
            ' 2. For example, 仕入 is 4 bytes and fails a limit of 3.
            intDataByte = Encoding.GetEncoding("Shift_JIS").GetByteCount(strData)

            If intDataByte > intByte Then
                FncByte_check = False
            End If
        Else
            ' For numbers, intByte is a digit count. An intByte of 5 gives a maximum of 99999, so
            ' "100000" fails while "-100000" passes.
            iKeta = (10 ^ intByte) - 1
            If CLng(strData) > iKeta Then
                FncByte_check = False
            End If
        End If

    End Function

#End Region

End Class
