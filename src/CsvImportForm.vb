' Defines the designer-side half of a Windows Forms screen that reports CSV import results through
' its labels and file-path text boxes, with an option pair for error handling. It declares the
' controls, the form-level flags and the rounding fields, plus a Shift_JIS encoding and an XML
' serializer for the nested XmlData type. The constructor runs the field initializers first, then
' InitializeComponent builds the controls.
Option Strict Off
Option Explicit On

'2021/05/07 仕入１２０４対応

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class CsvImportForm
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The container exists only once a designer component has been added, and components are
        ' released only on an explicit Dispose, not from the finalizer.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Base disposal runs whether or not the container was present.
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses on this form attach to each control's events.
    ''' </summary>
    Friend WithEvents CntHP As cntHaedPanel.cntHeadPanel
    Friend WithEvents lbl処理区分 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblRead_Co As System.Windows.Forms.Label
    Friend WithEvents OkCountLabel As System.Windows.Forms.Label
    Friend WithEvents lblOKNG_Co As System.Windows.Forms.Label
    Friend WithEvents lblSyori_Co As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lblTouroku_Co As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtOK_File As System.Windows.Forms.TextBox
    Friend WithEvents lblERR_Memo As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtNG_File As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtRead_File As System.Windows.Forms.TextBox
    Friend WithEvents lblSiireCD As System.Windows.Forms.Label
    Friend WithEvents lblSIIRE As System.Windows.Forms.Label
    Friend WithEvents lblSiireNM As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ErrorOnRadio As System.Windows.Forms.RadioButton
    Friend WithEvents rbnERROff As System.Windows.Forms.RadioButton
    Friend WithEvents lblSiireMemo As System.Windows.Forms.Label
    Friend WithEvents lblヘッド As System.Windows.Forms.Label
    Friend WithEvents lbl種別 As System.Windows.Forms.Label
    Friend WithEvents NgCountLabel As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label

#Region "変数定義"
    Private mblnDBOpen As Boolean               'DBオープンフラグ
    Private mstrCommand As String                           'SQL文コマンド格納変数

    ''' <summary>
    ''' A bound of 24 gives 25 elements, indexed 0 to 24.
    ''' </summary>
    Private Fkey(24) As Boolean                             'Fキーボタン入力判定
    Private mblnChk_Cancel As Boolean                       'キャンセルボタンフラグ
    Private mblnERR_On As Boolean
    Private mblnFButton_On As Boolean                       'Fキーボタン押下判定

    ''' <summary>
    ''' These objects are created as field initializers, before the constructor body runs.
    ''' </summary>
    Private mconCONTROL As New System.Windows.Forms.Control              'コントローラー格納用
    Private mlbl処理区分 As New System.Windows.Forms.Label               '処理区分格納用

    '部門制御関連
    Private mintBumon As Integer
    Private mintHasu As Integer             '端数処理基数
    Private mintDKEI_Hasu As Integer        '表示在庫計
    Private mintUKEI_Hasu As Integer        '売上原価計
    Private mintBUDUMI_Hasu As Integer      '部/内掛在庫計

    ''' <summary>
    ''' Stays Nothing until assigned, so readers must check it first.
    ''' </summary>
    Public mXml画面定義 As XmlData = Nothing
    Public mstr画面定義_File As String = "\INI\H0391MH_仕入CSV取込.xml"
    Public mstrXml画面定義_File As String

    ''' <summary>
    ''' The encoding is looked up once per form instance; on runtimes without the Shift_JIS code
    ''' page this initializer throws and the form cannot be constructed.
    ''' </summary>
    Public Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' Building an XmlSerializer is costly, so one instance per form is kept for reuse.
    ''' </summary>
    Public serializer As New System.Xml.Serialization.XmlSerializer(GetType(CsvImportForm.XmlData)) 'XMLファイルのシリアライズ

#End Region

    Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub
End Class
