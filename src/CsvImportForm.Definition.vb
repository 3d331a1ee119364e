' Defines the purchase-detail CSV import screen as comma-separated strings in mXml画面定義 and unpacks
' them into shared global state. Each string holds a label plus Flag, col, Check, Num, Zero, Byte
' and NULL settings. subXML_NoFile fills in default strings and serializes them to the definition
' file. subXml_to_項目Data splits each string into a fixed gudt項目Data slot and also sets the report
' header names, printer name and command options. Every parser reads by position in the split
' array, so field order inside each string matters. SubDataTable_set builds keyed lookup
' DataTables, filling most of them from the database for the company in gintIni会社.
Partial Public Class CsvImportForm
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Writes a complete default definition so the screen can start when no definition file is
    ''' present. Passing False to the StreamWriter overwrites any existing file instead of
    ''' appending. The file is written in Shift_JIS.
    ''' </summary>
    Private Sub subXML_NoFile()
        ' This first string also serves as a column legend: after Dummy and the label come Flag,
        ' col, Check, Num, Zero, Byte and NULL. sub各項目定義変換処理 reads them in that order as indices 2
        ' to 8.
        mXml画面定義.Xml名称 = "Dummy,         仕入明細ＣＳＶ取込,Flag,col,Check,Num,Zero,Byte,NULL,"
        mXml画面定義.Xmlタイトル = "Dummy,     仕入ＣＳＶ取込処理,0000,014,00000,000,0000,0000,0,"
        mXml画面定義.Xml種別 = "Dummy,                 仕入データ,0000,000,00000,000,0000,0000,0,"
        mXml画面定義.Xmlヘダー = "Dummy,                         ,0001,000,00000,000,0000,0000,0,"
        mXml画面定義.Xml処理日付 = "Dummy,               処理日付,0001,002,00001,001,0001,0008,1,"
        mXml画面定義.Xml店舗 = "Dummy,              　　　　 店舗,0001,001,00001,001,0001,0005,1,"
        mXml画面定義.Xml区分 = "Dummy,              　   仕入区分,0001,006,00000,001,0001,0001,0,"
        mXml画面定義.Xml仕入先 = "Dummy,                   仕入先,0001,000,00000,001,0001,0006,1,"
        mXml画面定義.Xml伝票日付 = "Dummy,            　 伝票日付,0001,002,00001,001,0001,0008,1,"
        mXml画面定義.Xml伝票番号 = "Dummy,               伝票番号,0001,004,00000,001,0001,0008,1,"
        mXml画面定義.Xml行番号 = "Dummy,              　　 行番号,0001,005,00000,001,0001,0003,1,"
        mXml画面定義.Xml担当者 = "Dummy,              　　 担当者,0001,014,00000,001,0001,0013,1,"
        mXml画面定義.Xmlメーカー = "Dummy,               メーカー,0000,000,00000,001,0000,0009,1,"
        mXml画面定義.Xml部門 = "Dummy,              　　　　 部門,0001,009,00001,001,0001,0004,1,"
        mXml画面定義.Xml商品 = "Dummy,              　　　　 商品,0001,007,00001,001,0000,0013,0,"
        mXml画面定義.Xml特売 = "Dummy,              　　　　 特売,0000,000,00000,001,0000,0001,0,"
        mXml画面定義.Xml発注 = "Dummy,              　　　　 発注,0000,000,00000,001,0000,0001,0,"
        mXml画面定義.Xml委託 = "Dummy,              　　　　 委託,0000,000,00000,001,0000,0001,0,"
        mXml画面定義.Xml数量 = "Dummy,              　　　　 数量,0001,010,00000,001,0001,0010,1,"
        mXml画面定義.Xml原価 = "Dummy,              　　 原価税抜,0001,012,00000,001,0000,0010,0,"
        mXml画面定義.Xml原価S = "Dummy,              　  原価税込,0000,000,00000,001,0000,0010,0,"
        mXml画面定義.Xml原価N = "Dummy,               　 原価入力,0000,000,00000,001,0000,0010,0,"
        mXml画面定義.Xml売価 = "Dummy,              　　 売価税抜,0001,011,00000,001,0000,0010,0,"
        mXml画面定義.Xml売価S = "Dummy,              　  売価税込,0000,000,00000,001,0000,0010,0,"
        mXml画面定義.Xml売価N = "Dummy,               　 売価入力,0000,000,00000,001,0000,0010,0,"
        mXml画面定義.Xml原価合計 = "Dummy,           原価合計税抜,0001,013,00001,001,0000,0009,0,"
        mXml画面定義.Xml原価合計S = "Dummy,          原価合計税込,0000,000,00001,001,0000,0009,0,"
        mXml画面定義.Xml原価合計N = "Dummy,          原価合計入力,0000,000,00001,001,0000,0009,0,"
        mXml画面定義.Xml売価合計 = "Dummy,           売価合計税抜,0000,000,00001,001,0000,0009,0,"
        mXml画面定義.Xml売価合計S = "Dummy,          売価合計税込,0000,000,00001,001,0000,0009,0,"
        mXml画面定義.Xml売価合計N = "Dummy,          売価合計入力,0000,000,00001,001,0000,0009,0,"
        mXml画面定義.Xml品番 = "Dummy,              　　　　 品番,0000,000,00000,000,0000,0015,0,"
        mXml画面定義.Xmlカラー = "Dummy,              　　 カラー,0000,000,00000,001,0001,0004,1,"
        mXml画面定義.Xmlサイズ = "Dummy,               　　サイズ,0000,000,00000,001,0001,0004,1,"
        mXml画面定義.Xml季節 = "Dummy,              　　　　 季節,0000,000,00000,001,0001,0004,1,"
        mXml画面定義.Xml帳合先 = "Dummy,              　 　帳合先,0000,000,00001,001,0001,0006,1,"
        mXml画面定義.Xmlカラー名称 = "Dummy,           カラー名称,0000,000,00000,000,0000,0010,0,"
        mXml画面定義.Xmlサイズ名称 = "Dummy,           サイズ名称,0000,000,00000,000,0000,0010,0,"
        mXml画面定義.Xml税区分 = "Dummy,          　　　　 税区分,0000,000,00000,000,0000,0010,0,"
        mXml画面定義.Xml在庫更新 = "Dummy,          　　 在庫更新,0000,000,00000,000,0000,0010,0,"
        ' Some fields here have four digits where other entries use three or five. CInt reads only
        ' the value, so 000, 0000 and 00000 all become 0.
        mXml画面定義.Xmlパーセント歩積み = "Dummy,       ％歩積み,0001,000,0000,0000,0000,0005,0,"
        mXml画面定義.Xml金額歩積み = "Dummy,           金額歩積み,0001,000,0000,0000,0000,0004,0,"
        mXml画面定義.Xml素原価 = "Dummy,               素原価税抜,0001,000,0000,0000,0000,0010,0,"
        mXml画面定義.Xml素原価S = "Dummy,              素原価税込,0001,000,0000,0000,0000,0010,0,"
        mXml画面定義.Xml素原価N = "Dummy,              素原価入力,0001,000,0000,0000,0000,0010,0,"
        mXml画面定義.Xml素原価合計 = "Dummy,       素原価合計税抜,0000,000,0000,0000,0000,0010,0,"
        mXml画面定義.Xml素原価合計S = "Dummy,      素原価合計税込,0000,000,0000,0000,0000,0010,0,"
        mXml画面定義.Xml素原価合計N = "Dummy,      素原価合計入力,0000,000,0000,0000,0000,0010,0,"
        mXml画面定義.XmlT値引 = "Dummy,                       値引,0001,016,00000,001,0000,0007,0,"
        mXml画面定義.XmlT送料 = "Dummy,               　  　  送料,0001,017,00000,001,0000,0007,0,"
        mXml画面定義.XmlT消費税 = "Dummy,                   消費税,0001,015,00000,001,0000,0007,0,"
        ' For the three file entries, field 0 holds a folder and field 1 a file name instead of
        ' Dummy and a label. They are still parsed like every other entry, into slots 201 to 203.
        mXml画面定義.Xml読込ファイル = "c:\Mate\READ_FILE,SIIRE.CSV,0000,000,00000,000,0000,0000,0000,"
        mXml画面定義.Xml正常ファイル = "c:\Mate\READ_OK_FILE,OK_仕入File,0030,000,00000,000,0000,0000,0000,"
        mXml画面定義.Xmlエラーファイル = "c:\Mate\READ_NG_FILE,NG_仕入File,0000,000,00000,000,0000,0000,0000,"
        ' Only the split positions matter here, not the text. sub帳票ヘッダー項目定義変換処理 reads indices 1 to
        ' 30, and the trailing run of commas supplies empty names for the unused header columns.
        mXml画面定義.Xml帳票ヘッダーA = "Dummy,ライン,処理日,店舗,仕入先,伝票番号,行,商品,エラータイプ,エラー内容 (Nu)=NULL(N)=Numeric(Z)=Zero(B)=Byte(??)=MFCheck,,,,,,,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xmlプリンター = ""
        '書き込み用ストリームライターオブジェクトの生成
        Dim sw As New System.IO.StreamWriter(mstrXml画面定義_File, False, Shift_JIS) 'true:追加書き込み
        'シリアル化して書き込む
        serializer.Serialize(sw, mXml画面定義)
        ' Close flushes the buffered serialized XML to disk. Without it the definition file could
        ' be left incomplete.
        sw.Close()
        Exit Sub
    End Sub

    ''' <summary>
    ''' Needs mXml画面定義 and mstrCommand to be loaded first. Every field string must split into at
    ''' least nine elements, or indexing throws. The numeric positions must also be valid for CInt,
    ''' or it throws InvalidCastException.
    ''' </summary>
    Public Sub subXml_to_項目Data()
        Dim strData() As String

        'タイトル行数
        gudt項目Data(0).intColam = 14

        ' Trim strips the space padding that aligns the labels in the default strings, so only the
        ' label text is stored.
        strData = Split(mXml画面定義.Xml名称, ",")             ' タイトル
        gstrH0391MHTitle = Trim(strData(1))
        strData = Split(mXml画面定義.Xmlタイトル, ",")         ' タイトル
        gHeaderTitle = Trim(strData(1))
        strData = Split(mXml画面定義.Xml種別, ",")             ' 区分
        ' Field 2 of the 種別 and ヘダー strings is read as a number; the defaults give 0 and 1.
        gint1LineFlag = CInt(strData(2))
        gstr種別 = Trim(strData(1))
        strData = Split(mXml画面定義.Xmlヘダー, ",")
        gint2LineFlag = CInt(strData(2))

        strData = Split(mXml画面定義.Xmlタイトル, ",")         ' タイトル
        ' This call rewrites slot 0 completely, so its intColam becomes the col field of the タイトル
        ' string (14 in the defaults). That replaces the value set a few lines above.
        Call sub各項目定義変換処理(strData, 0)

        ' The column maximum is reset only after slot 0 is converted, so the title entry never
        ' counts toward it.
        gintMax_SITZMcolam = 0
        strData = Split(mXml画面定義.Xml処理日付, ",")
        ' Slot numbers are fixed per field and are not consecutive. Slots this method never
        ' writes, such as 1, 5, 7, 11 and 19, keep whatever they held before.
        Call sub各項目定義変換処理(strData, 2)
        strData = Split(mXml画面定義.Xml店舗, ",")
        Call sub各項目定義変換処理(strData, 3)
        strData = Split(mXml画面定義.Xml区分, ",")
        Call sub各項目定義変換処理(strData, 4)
        strData = Split(mXml画面定義.Xml仕入先, ",")
        Call sub各項目定義変換処理(strData, 6)
        strData = Split(mXml画面定義.Xml伝票日付, ",")
        Call sub各項目定義変換処理(strData, 8)
        strData = Split(mXml画面定義.Xml伝票番号, ",")
        Call sub各項目定義変換処理(strData, 9)
        strData = Split(mXml画面定義.Xml行番号, ",")
        Call sub各項目定義変換処理(strData, 10)
        strData = Split(mXml画面定義.Xml担当者, ",")
        Call sub各項目定義変換処理(strData, 12)
        strData = Split(mXml画面定義.Xmlメーカー, ",")
        Call sub各項目定義変換処理(strData, 13)
        strData = Split(mXml画面定義.Xml部門, ",")
        Call sub各項目定義変換処理(strData, 14)
        strData = Split(mXml画面定義.Xml商品, ",")
        Call sub各項目定義変換処理(strData, 15)
        strData = Split(mXml画面定義.Xml特売, ",")
        Call sub各項目定義変換処理(strData, 16)
        strData = Split(mXml画面定義.Xml発注, ",")
        Call sub各項目定義変換処理(strData, 17)
        strData = Split(mXml画面定義.Xml委託, ",")
        Call sub各項目定義変換処理(strData, 18)
        strData = Split(mXml画面定義.Xml数量, ",")
        Call sub各項目定義変換処理(strData, 20)
        strData = Split(mXml画面定義.Xml原価, ",")
        Call sub各項目定義変換処理(strData, 21)
        strData = Split(mXml画面定義.Xml原価S, ",")
        Call sub各項目定義変換処理(strData, 22)
        strData = Split(mXml画面定義.Xml原価N, ",")
        Call sub各項目定義変換処理(strData, 23)
        strData = Split(mXml画面定義.Xml売価, ",")
        Call sub各項目定義変換処理(strData, 24)
        strData = Split(mXml画面定義.Xml売価S, ",")
        Call sub各項目定義変換処理(strData, 25)
        strData = Split(mXml画面定義.Xml売価N, ",")
        Call sub各項目定義変換処理(strData, 26)
        strData = Split(mXml画面定義.Xml原価合計, ",")
        Call sub各項目定義変換処理(strData, 27)
        strData = Split(mXml画面定義.Xml原価合計S, ",")
        Call sub各項目定義変換処理(strData, 28)
        strData = Split(mXml画面定義.Xml原価合計N, ",")
        Call sub各項目定義変換処理(strData, 29)
        strData = Split(mXml画面定義.Xml売価合計, ",")
        Call sub各項目定義変換処理(strData, 30)
        strData = Split(mXml画面定義.Xml売価合計S, ",")
        Call sub各項目定義変換処理(strData, 31)
        strData = Split(mXml画面定義.Xml売価合計N, ",")
        Call sub各項目定義変換処理(strData, 32)
        strData = Split(mXml画面定義.Xml品番, ",")
        Call sub各項目定義変換処理(strData, 41)
        strData = Split(mXml画面定義.Xmlカラー, ",")
        Call sub各項目定義変換処理(strData, 42)
        strData = Split(mXml画面定義.Xmlサイズ, ",")
        Call sub各項目定義変換処理(strData, 43)
        strData = Split(mXml画面定義.Xml季節, ",")
        Call sub各項目定義変換処理(strData, 44)
        strData = Split(mXml画面定義.Xml帳合先, ",")
        Call sub各項目定義変換処理(strData, 54)
        strData = Split(mXml画面定義.Xmlカラー名称, ",")
        Call sub各項目定義変換処理(strData, 55)
        strData = Split(mXml画面定義.Xmlサイズ名称, ",")
        Call sub各項目定義変換処理(strData, 56)
        strData = Split(mXml画面定義.Xml税区分, ",")
        Call sub各項目定義変換処理(strData, 57)
        strData = Split(mXml画面定義.Xml在庫更新, ",")
        Call sub各項目定義変換処理(strData, 58)
        strData = Split(mXml画面定義.XmlT値引, ",")
        Call sub各項目定義変換処理(strData, 59)
        strData = Split(mXml画面定義.XmlT送料, ",")
        Call sub各項目定義変換処理(strData, 60)
        strData = Split(mXml画面定義.XmlT消費税, ",")
        Call sub各項目定義変換処理(strData, 61)
        strData = Split(mXml画面定義.Xmlパーセント歩積み, ",")
        Call sub各項目定義変換処理(strData, 62)
        strData = Split(mXml画面定義.Xml金額歩積み, ",")
        Call sub各項目定義変換処理(strData, 63)
        strData = Split(mXml画面定義.Xml素原価, ",")
        Call sub各項目定義変換処理(strData, 64)
        strData = Split(mXml画面定義.Xml素原価S, ",")
        Call sub各項目定義変換処理(strData, 65)
        strData = Split(mXml画面定義.Xml素原価N, ",")
        Call sub各項目定義変換処理(strData, 66)
        strData = Split(mXml画面定義.Xml素原価合計, ",")
        Call sub各項目定義変換処理(strData, 67)
        strData = Split(mXml画面定義.Xml素原価合計S, ",")
        Call sub各項目定義変換処理(strData, 68)
        strData = Split(mXml画面定義.Xml素原価合計N, ",")
        Call sub各項目定義変換処理(strData, 69)
        strData = Split(mXml画面定義.Xml読込ファイル, ",")
        ' Slots 201 to 203 go through the same converter. A nonzero Flag with a col above the
        ' current maximum would also raise gintMax_SITZMcolam.
        Call sub各項目定義変換処理(strData, 201)
        strData = Split(mXml画面定義.Xml正常ファイル, ",")
        Call sub各項目定義変換処理(strData, 202)
        strData = Split(mXml画面定義.Xmlエラーファイル, ",")
        Call sub各項目定義変換処理(strData, 203)
        strData = Split(mXml画面定義.Xml帳票ヘッダーA, ",")         ' エラー内容
        ' Header names go to slot 0 of a separate array. They do not use gudt項目Data.
        Call sub帳票ヘッダー項目定義変換処理(strData, 0)
        gstrPrinterNm = mXml画面定義.Xmlプリンター

        strData = Split(mstrCommand, ",")
        ' Command values are copied by position. They must be parsed before the auto-run test
        ' below reads gudtCommandData(1).
        Call subＣｏｍｍａｎｄ項目定義変換処理(strData)

        ' Only the exact string "1" turns auto-run on. Any other value leaves gblnAutoRun as it
        ' was, because the Else branch is empty.
        If gudtCommandData(1).mstrCommand = "1" Then
            gblnAutoRun = True
        Else
        End If
    End Sub

    '----------------------------------------------------------------------
    '　機能：各項目定義の変換処理
    '　引数：string()
    '　戻値：
    '----------------------------------------------------------------------
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        ' Example with the default 処理日付 string: the nine split positions give Flag 1, col 2, Check
        ' 1, Num 1, Zero 1, Byte 8 and NULL 1. The empty tenth element left by the trailing comma
        ' is ignored. Leading zeros vanish through CInt.
        With gudt項目Data(intI)
            .strDummy = strData(0)
            .strName = strData(1)
            .intFlag = CInt(strData(2))
            .intColam = CInt(strData(3))
            .intCheck = CInt(strData(4))
            .intNumeric = CInt(strData(5))
            .intZero = CInt(strData(6))
            .intByte = CInt(strData(7))
            .intNull = CInt(strData(8))
            ' Only entries with Flag above zero affect the maxima. Slots 100 to 199 also feed
            ' gintMax_SITZTcolam.
            If intI < 100 Then          ' 種別毎 進捗確認の項目を選択するため
                If .intFlag > 0 Then
                    If .intColam > gintMax_SITZMcolam Then
                        gintMax_SITZMcolam = .intColam ' SITZM項目Titleの最大項目数取得
                    End If
                End If
            ElseIf intI < 200 Then          ' 種別毎
                If .intFlag > 0 Then
                    If .intColam > gintMax_SITZTcolam Then
                        gintMax_SITZTcolam = .intColam ' SITZT項目Nameの最大項目数取得
                    End If
                End If
            End If
            ' This check runs for every slot number, so gintMax_SITZMcolam becomes the largest col
            ' of any flagged entry. With the defaults it ends at 17, from 送料. 担当者 gives 14, 消費税 15
            ' and 値引 16, and the flagged 正常ファイル entry has col 0.
            If .intFlag > 0 Then
                If .intColam > gintMax_SITZMcolam Then
                    gintMax_SITZMcolam = .intColam ' SITZM項目Titleの最大項目数取得
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Copies up to five comma-separated command values into gudtCommandData slots 1 to 5, one slot
    ''' higher than their split position. Extra values are ignored. Slots with no matching value
    ''' keep their previous contents.
    ''' </summary>
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)
        Dim intI As Integer

        ' VB Split of an empty string returns one empty element, so slot 1 is always written, even
        ' with no command text.
        For intI = 0 To strData.GetUpperBound(0)
            Select Case intI
                Case Is = 0
                    gudtCommandData(1).mstrCommand = strData(0)
                Case Is = 1
                    gudtCommandData(2).mstrCommand = strData(1)
                Case Is = 2
                    gudtCommandData(3).mstrCommand = strData(2)
                Case Is = 3
                    gudtCommandData(4).mstrCommand = strData(3)
                Case Is = 4
                    gudtCommandData(5).mstrCommand = strData(4)
            End Select
        Next
    End Sub

    '----------------------------------------------------------------------
    '　機能：帳票ヘッダー項目定義の変換処理
    '　引数：string()
    '　戻値：
    '----------------------------------------------------------------------
    Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        ' Copies split positions 1 to 30 into the thirty header name fields. Position 0 (Dummy) is
        ' skipped. An array with fewer than 31 elements throws here.
        With gudt帳票ヘッダー項目Data(intI)
            .mstrHeaderNm1 = strData(1)
            .mstrHeaderNm2 = strData(2)
            .mstrHeaderNm3 = strData(3)
            .mstrHeaderNm4 = strData(4)
            .mstrHeaderNm5 = strData(5)
            .mstrHeaderNm6 = strData(6)
            .mstrHeaderNm7 = strData(7)
            .mstrHeaderNm8 = strData(8)
            .mstrHeaderNm9 = strData(9)
            .mstrHeaderNm10 = strData(10)
            .mstrHeaderNm11 = strData(11)
            .mstrHeaderNm12 = strData(12)
            .mstrHeaderNm13 = strData(13)
            .mstrHeaderNm14 = strData(14)
            .mstrHeaderNm15 = strData(15)
            .mstrHeaderNm16 = strData(16)
            .mstrHeaderNm17 = strData(17)
            .mstrHeaderNm18 = strData(18)
            .mstrHeaderNm19 = strData(19)
            .mstrHeaderNm20 = strData(20)
            .mstrHeaderNm21 = strData(21)
            .mstrHeaderNm22 = strData(22)
            .mstrHeaderNm23 = strData(23)
            .mstrHeaderNm24 = strData(24)
            .mstrHeaderNm25 = strData(25)
            .mstrHeaderNm26 = strData(26)
            .mstrHeaderNm27 = strData(27)
            .mstrHeaderNm28 = strData(28)
            .mstrHeaderNm29 = strData(29)
            .mstrHeaderNm30 = strData(30)
        End With
    End Sub

    ''' <summary>
    ''' Prepares all lookup tables used during the import. Each helper adds key columns, so calling
    ''' this twice on the same tables would throw a DuplicateNameException.
    ''' </summary>
    Private Sub SubDataTable_set()
        Call SubDataTable_Tenpo()
        Call SubDataTable_bumon()
        Call SubDataTable_maker()
        Call SubDataTable_Class()
        Call SubDataTable_Siire()
        Call SubDataTable_Hinban()

        Call SubDataTable_Tanto()
        Call SubDataTable_Sname()
        Call SubDataTable_DenpGyo()
    End Sub

    ''' <summary>
    ''' Gives the table a primary key before loading. This lets rows be found by key with
    ''' DataTable.Rows.Find, and a duplicate key while loading raises a ConstraintException.
    ''' </summary>
    Private Sub SubDataTable_Tenpo()
        Dim colP(0) As System.Data.DataColumn

        colP(0) = gdtbTenpo.Columns.Add("CD", GetType(Int32))
        gdtbTenpo.PrimaryKey = colP

        With gobjTenpo
            .mintKAISYA = gintIni会社
            ' The company code is set on the loader object before the query, so the rows fetched
            ' are limited to that company.
            .fncSQL_DataTable_Index_Get(gdtbTenpo)
        End With
    End Sub

    Private Sub SubDataTable_bumon()
        Dim colP(0) As System.Data.DataColumn

        colP(0) = gdtbBumon.Columns.Add("CD", GetType(Int32))
        gdtbBumon.PrimaryKey = colP

        With gobjBumon
            .mintKaisya = gintIni会社
            .fncSQL_DataTable_Index_Get(gdtbBumon)
        End With
    End Sub

    Private Sub SubDataTable_maker()
        Dim colP(0) As System.Data.DataColumn

        colP(0) = gdtbMaker.Columns.Add("CD", GetType(Int32))
        gdtbMaker.PrimaryKey = colP

        With gobjMaker
            .mintKaisya = gintIni会社
            .fncSQL_DataTable_Index_Get(gdtbMaker)
        End With
    End Sub

    Private Sub SubDataTable_Class()
        Dim colP(0) As System.Data.DataColumn

        colP(0) = gdtbClass.Columns.Add("CD", GetType(Int32))
        gdtbClass.PrimaryKey = colP

        With gobjClass
            .mintKaisya = gintIni会社
            .fncSQL_DataTable_Index_Get(gdtbClass)
        End With
    End Sub

    Private Sub SubDataTable_Siire()
        Dim colP(0) As System.Data.DataColumn

        colP(0) = gdtbSiire.Columns.Add("CD", GetType(Int32))
        gdtbSiire.PrimaryKey = colP

        With gobjSiire
            .mintKAISYA = gintIni会社
            .fncSQL_DataTable_Index_Get(gdtbSiire)
        End With
    End Sub

    ''' <summary>
    ''' Uses a composite key of maker code and item number. The same HINBAN can therefore exist
    ''' under different makers, and lookups must supply both values.
    ''' </summary>
    Private Sub SubDataTable_Hinban()
        Dim colP(1) As System.Data.DataColumn

        colP(0) = gdtbHinban.Columns.Add("MAKER", GetType(Int32))
        colP(1) = gdtbHinban.Columns.Add("HINBAN", GetType(String))

        gdtbHinban.PrimaryKey = colP

        With gobjHinban
            .mintKAISYA = gintIni会社   ' SQL に　指定するため
            .fncSQL_DataTable_Index_Get(gdtbHinban)
        End With
    End Sub

    Private Sub SubDataTable_Tanto()
        Dim colP(0) As System.Data.DataColumn

        ' This key is Int64, while the other single-code lookups use Int32. Values passed to Find
        ' must fit this key type.
        colP(0) = gdtbTanto.Columns.Add("CD", GetType(Int64))
        gdtbTanto.PrimaryKey = colP

        With gobjTanto
            .mintKAISYA = gintIni会社
            .fncSQL_DataTable_Index_Get(gdtbTanto)
        End With
    End Sub

    Private Sub SubDataTable_Sname()
        Dim colP(1) As System.Data.DataColumn

        ' Uses a two-part integer key of Main and Sub. Each row is identified by the pair, not by
        ' either value alone.
        colP(0) = gdtbSname.Columns.Add("Main", GetType(Int32))
        colP(1) = gdtbSname.Columns.Add("Sub", GetType(Int32))
        gdtbSname.PrimaryKey = colP

        With gobjSname
            .mintKaisya = gintIni会社
            .fncSQL_DataTable_Index_Get(gdtbSname)
        End With
    End Sub

    ''' <summary>
    ''' Only the structure is built here; no rows are loaded. The three-column key makes adding a
    ''' second row with the same SIIRE, DENP and GYO values throw a ConstraintException.
    ''' </summary>
    Private Sub SubDataTable_DenpGyo()
        Dim colP(2) As System.Data.DataColumn

        colP(0) = gdtbDenpGyo.Columns.Add("SIIRE", GetType(Int32))
        colP(1) = gdtbDenpGyo.Columns.Add("DENP", GetType(Int32))
        colP(2) = gdtbDenpGyo.Columns.Add("GYO", GetType(Int32))
        gdtbDenpGyo.PrimaryKey = colP

    End Sub

End Class
