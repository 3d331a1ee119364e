Option Strict Off
Option Explicit On

Imports System.IO

'==========================================================================================
'   H0391MH 仕入CSV取込 共通変数
'==========================================================================================
Public Module Globals

    Public Const gstrPGMID As String = "H0391MH"
    Public gstrVER As String
    Public gstrAPL_PATH As String

    ''' <summary>
    ''' Members take the default values 0 to 11, so F1 is 0 and F12 is 11.
    ''' </summary>
    Public Enum eFnKey
        F1
        F2
        F3
        F4
        F5
        F6
        F7
        F8
        F9
        F10
        F11
        F12
    End Enum

#Region "構造体"
    ''' <summary>
    ''' One screen-definition row; SubOK_File_Delete reads element 202 of this type, using strDummy
    ''' as a folder, strName as a file-name prefix and intFlag as days to keep.
    ''' </summary>
    Public Structure udt項目Data
        Dim strDummy As String
        Dim strName As String
        Dim intFlag As Integer
        Dim intColam As Integer
        Dim intCheck As Integer
        Dim intNumeric As Integer
        Dim intZero As Integer
        Dim intByte As Integer
        Dim intNull As Integer
    End Structure

    ''' <summary>
    ''' Thirty numbered header name strings in one structure; gudt帳票ヘッダー項目Data declares exactly one
    ''' element of it.
    ''' </summary>
    Public Structure udt帳票ヘッダー項目Data
        Dim mstrHeaderNm1 As String
        Dim mstrHeaderNm2 As String
        Dim mstrHeaderNm3 As String
        Dim mstrHeaderNm4 As String
        Dim mstrHeaderNm5 As String
        Dim mstrHeaderNm6 As String
        Dim mstrHeaderNm7 As String
        Dim mstrHeaderNm8 As String
        Dim mstrHeaderNm9 As String
        Dim mstrHeaderNm10 As String
        Dim mstrHeaderNm11 As String
        Dim mstrHeaderNm12 As String
        Dim mstrHeaderNm13 As String
        Dim mstrHeaderNm14 As String
        Dim mstrHeaderNm15 As String
        Dim mstrHeaderNm16 As String
        Dim mstrHeaderNm17 As String
        Dim mstrHeaderNm18 As String
        Dim mstrHeaderNm19 As String
        Dim mstrHeaderNm20 As String
        Dim mstrHeaderNm21 As String
        Dim mstrHeaderNm22 As String
        Dim mstrHeaderNm23 As String
        Dim mstrHeaderNm24 As String
        Dim mstrHeaderNm25 As String
        Dim mstrHeaderNm26 As String
        Dim mstrHeaderNm27 As String
        Dim mstrHeaderNm28 As String
        Dim mstrHeaderNm29 As String
        Dim mstrHeaderNm30 As String
    End Structure

    Public Structure udtCommandData
        ''' <summary>
        ''' One command text per slot of gudtCommandData.
        ''' </summary>
        Dim mstrCommand As String
    End Structure

    '読込データ（１行分）
    Public Structure udtSITZM_Read
        ''' <summary>
        ''' Numeric fields are Integer, Long or Decimal and text fields are String, so a new
        ''' instance starts with every number 0 and every String Nothing.
        ''' </summary>
        Dim mintSDATE As Integer
        Dim mintTENPO As Integer
        Dim mintKUBN As Integer
        Dim mintSIIRE As Integer
        Dim mintDDATE As Integer
        Dim mintDENP As Integer
        Dim mintGYO As Integer
        Dim mlngTANTO As Long
        Dim mintMaker As Integer
        Dim mintBUMON As Integer
        Dim mlngJAN As Long
        Dim mintTOKUBAI As Integer
        Dim mintHAHOU As Integer
        Dim mintITAK As Integer
        Dim mdecKOSU As Decimal
        Dim mdecDKIN As Decimal
        Dim mdecDKINS As Decimal
        Dim mdecDKINN As Decimal
        Dim mdecUKIN As Decimal
        Dim mdecUKINS As Decimal
        Dim mdecUKINN As Decimal
        Dim mdecDKEI As Decimal
        Dim mdecDKEIS As Decimal
        Dim mdecDKEIN As Decimal
        Dim mdecUKEI As Decimal
        Dim mdecUKEIS As Decimal
        Dim mdecUKEIN As Decimal
        Dim mstrHINBAN As String
        Dim mintCOLONO As Integer
        Dim mintSIZENO As Integer
        Dim mintKISETU As Integer
        Dim mintTYOUAI As Integer
        Dim mstrCOLOR As String
        Dim mstrSSIZE As String
        Dim mintTAXKUBN As Integer
        Dim mintZKOUSIN As Integer
        Dim mdecNEBIK As Decimal
        Dim mdecSORYO As Decimal
        Dim mdecTAXKIN As Decimal
        Dim mdecBUDUMI_P As Decimal
        Dim mdecBUDUMI_KIN As Decimal
        Dim mdecBUDUMI_PKIN As Decimal
        Dim mdecBUDUMI_PKEI As Decimal
        Dim mdecBUDUMI_KEI As Decimal
        Dim mdecSDKIN As Decimal
        Dim mdecSDKINS As Decimal
        Dim mdecSDKINN As Decimal
        Dim mdecSDKEI As Decimal
        Dim mdecSDKEIS As Decimal
        Dim mdecSDKEIN As Decimal
        Dim mintSOUGAKU As Integer
        Dim mintERR As Integer
        Dim mstrErr As String
        Dim mintSyoriDate As Integer
        Dim mintSyoriTime As Integer
    End Structure
#End Region

#Region "初期設定（INI）"
    Public gintIni会社 As Integer
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String
    Public gintIni端末 As Integer
    Public gstrIni端末名称 As String
    Public glngIni担当者 As Long
    Public gintInt複数起動 As Integer
    Public gstrIniオラクル As String
    Public gstrIniCSV_READ_PATH As String
    Public gstrIniCSV_READ_PATHLast As String
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String
    Public gstrIniCSV_WRITE_PATHLast As String
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH As String
    Public gstrIniPDF_PATH As String
    Public gstrIniLOG_PATH As String
    Public gstrIniLOG As String
    Public gintIni端末Level As Integer
    Public gintIni担当Level As Integer
    Public gintIniメンテMode As Integer
    Public gblnIni実行chk As Boolean
    Public gintIniSuperPassWord As Integer
    Public gintIniPrintNo As Integer
    Public gintIni検索 As Integer
    Public gintIni処理店舗 As Integer
    Public gstrIniプリンター As String
    Public gintIni週開始曜日 As Integer
    Public gintIni下代表示 As Integer
    Public gintIniTotalPage As Integer
#End Region

#Region "画面定義・処理制御"
    ''' <summary>
    ''' An upper bound of 203 gives 204 elements, 0 to 203, so index 202 used by SubOK_File_Delete
    ''' is in range.
    ''' </summary>
    Public gudt項目Data(203) As udt項目Data
    ''' <summary>
    ''' A bound of 0 means exactly one element.
    ''' </summary>
    Public gudt帳票ヘッダー項目Data(0) As udt帳票ヘッダー項目Data
    ''' <summary>
    ''' A bound of 5 gives six command slots, 0 to 5.
    ''' </summary>
    Public gudtCommandData(5) As udtCommandData
    Public gstrH0391MHTitle As String
    Public gHeaderTitle As String
    Public gstr種別 As String
    Public gint1LineFlag As Integer
    Public gint2LineFlag As Integer
    Public gintMax_SITZMcolam As Integer
    Public gintMax_SITZTcolam As Integer
    Public gblnAutoRun As Boolean
    Public gstrPrinterNm As String
    Public gintPrintType As Integer

    Public gstrReadFile As String
    Public gstrOKFile As String
    Public gstrNGFile As String
    Public gstrCSV_File_Name As String
    ''' <summary>
    ''' These are declared without a value, so each stream is Nothing until opened.
    ''' </summary>
    Public Fs_READ As FileStream
    Public Fs_OK As FileStream
    Public Fs_NG As FileStream
    Public gblnRead_File_Lock As Boolean
    Public gblnOK_File_Lock As Boolean
    Public gblnNG_File_Lock As Boolean

    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer
    Public gintLockDate As Integer
    Public gintLockDateEnd As Integer
    Public gblnEnableLockDate_SDate As Boolean
    Public gblnEnableLockDate_DDate As Boolean
    Public gintSIDENGYO As Integer
    Public gintKoteiSiire As Integer
    Public gintMaisaiTax As Integer
    Public gintInsert_Gyo_Type As Integer
    Public gintERRType As Integer
#End Region

#Region "件数・伝票編集"
    ''' <summary>
    ''' As module fields these counters start at 0, and nothing here resets them between runs.
    ''' </summary>
    Public gintOK_Co As Integer
    Public gintOKNG_Co As Integer
    Public gintNG_Co As Integer
    Public gintWrite_Co As Integer
    Public gintTouroku_Co As Integer
    Public gintWriteLine As Integer

    ''' <summary>
    ''' The array is declared without bounds, so it is Nothing until ReDim sizes it.
    ''' </summary>
    Public gudtSITZM() As udtSITZM_Read
    Public gudtM() As clsSITZ.udtSITZM
    Public gudtT As clsSITZ.udtSITZT
    Public gudtKEY As clsSITZ.udtSITZKey

    Public gintGYO As Integer
    Public gintData_SDATE As Integer
    Public gintData_TENPO As Integer
    Public gintData_KUBN As Integer
    Public gintData_SIIRE As Integer
    Public gintData_DENP As Integer
    Public gintBack_SDATE As Integer
    Public gintBack_TENPO As Integer
    Public gintBack_KUBN As Integer
    Public gintBack_SIIRE As Integer
    Public gintBack_DENP As Integer

    ''' <summary>
    ''' The array is Nothing until ReDim sizes it, and gintTenpo_max is a separate count that
    ''' nothing here ties to the array's bounds.
    ''' </summary>
    Public gintTenpo() As Integer
    Public gintTenpo_max As Integer
#End Region

#Region "Fキー色"
    ''' <summary>
    ''' These are Public variables set once at module start, not constants, so any code may change
    ''' the colors for the rest of the run.
    ''' </summary>
    Public gcolBフリー As Color = Color.LightSkyBlue
    Public gcolFフリー As Color = Color.Black
    Public gcolB新規 As Color = Color.LightGreen
    Public gcolF新規 As Color = Color.Black
    Public gcolB変更 As Color = Color.Khaki
    Public gcolF変更 As Color = Color.Black
    Public gcolB削除 As Color = Color.LightPink
    Public gcolF削除 As Color = Color.Black
    Public gcolB印字 As Color = Color.Plum
    Public gcolF印字 As Color = Color.Black
#End Region

#Region "マスター・データテーブル"
    ''' <summary>
    ''' Each table is created empty at module start, so none is Nothing before it is filled.
    ''' </summary>
    Public gdtbTenpo As New DataTable
    Public gdtbBumon As New DataTable
    Public gdtbMaker As New DataTable
    Public gdtbClass As New DataTable
    Public gdtbSiire As New DataTable
    Public gdtbHinban As New DataTable
    Public gdtbTanto As New DataTable
    Public gdtbSname As New DataTable
    Public gdtbDenpGyo As New DataTable
    Public gdtbTaxWork As New DataTable
#End Region

#Region "共通オブジェクト"
    ''' <summary>
    ''' The connection is created with no connection string, so it must be configured and opened
    ''' before any query. Frm店舗選択 queries through its own Public mcnnMate field, not this one.
    ''' </summary>
    Public mcnnMate As New Npgsql.NpgsqlConnection
    Public gobjCommDB As New clsCommDB.mclsCommDB
    Public gobjTenpo As New clsTENPO.mclsTENPO
    Public gobjBumon As New clsBUMON.mclsBUMON
    Public gobjTanto As New clsTANTO.mclsTANTO
    Public gobjSiire As New clsSIIRE.mclsSIIRE
    Public gobjSystm As New clsSYSTM.mclsSYSTM
    Public gobjMaker As New clsMAKER.mclsMAKER
    Public gobjClass As New clsCLASS.mclsCLASS
    Public gobjHinban As New clsHINBAN.mclsHINBAN
    Public gobjSname As New clsSNAME.mclsSNAME
    Public gobjSyohn As New ProductRecord
    Public gobjTaxMF As New clsTAXMF.mclsTAXMF
    Public gobj4Out5In As New cls4Out5In.mcls4Out5In
    Public gobj共通TAX As New cls共通TAX.mcls共通TAX
    Public gobj共通Budumi As New cls共通Budumi.mcls共通Budumi
    Public gobjJan As New clsJAN.mclsJAN
    Public gobjPassWord As New frmPassWord.mfrmPassWord
    ''' <summary>
    ''' This is the single instance shown inside FrmH0391MH_設定, and because it is created here once,
    ''' its store list and checks outlive each dialog.
    ''' </summary>
    Public gFrm店舗選択 As New Frm店舗選択
    Public gobjSITZ As New clsSITZ.mclsSITZ
#End Region

    ''' <summary>
    ''' 正常ファイル（名前_yyyyMMdd.csv）のうち、定義の正常ファイル行の Flag 日数より古いものを削除する。
    ''' </summary>
    Public Sub SubOK_File_Delete()
        ' The days to keep come from element 202's intFlag; zero or a negative value falls back to
        ' 30 days on the next line.
        Dim intDays As Integer = gudt項目Data(202).intFlag
        If intDays <= 0 Then intDays = 30
        Dim strDir As String = gudt項目Data(202).strDummy
        ' A missing folder ends the routine without deleting anything.
        If Not Directory.Exists(strDir) Then Exit Sub
        ' The limit is the date intDays before now as eight digits; with intDays 30, a file
        ' qualifies only if its date is more than 30 days back.
        Dim strLimit As String = Format(Now.AddDays(-intDays), "yyyyMMdd")
        ' The search pattern is the prefix, an underscore, anything, then .csv.
        For Each strFile As String In Directory.GetFiles(strDir, gudt項目Data(202).strName & "_*.csv")
            ' This drops the prefix and the underscore: for prefix OK, the name OK_12345678 leaves
            ' 12345678.
            Dim strDate As String = Path.GetFileNameWithoutExtension(strFile).Substring(gudt項目Data(202).strName.Length + 1)
            ' Only eight-digit numeric suffixes count. Both sides are Strings, so < compares text,
            ' which for equal-length digit strings matches date order, and a file dated on the
            ' limit day itself is kept.
            If strDate.Length = 8 AndAlso IsNumeric(strDate) AndAlso strDate < strLimit Then
                File.Delete(strFile)
            End If
        Next
    End Sub

End Module
