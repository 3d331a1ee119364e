Option Strict Off
Option Explicit On

Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.SectionReportModel

''' <summary>
''' エラーリスト（A4 横）。明細はエラー行１行につき１行で、DataSource の DataTable の列
''' LINE, SDATE, TENPO, SIIRE, DENP, GYO, JAN, ERRTYPE, ERRMSG を出す（F8 の CSV と同じ項目）。
''' 列タイトルは gudt帳票ヘッダー項目Data(0).mstrHeaderNm1～9、見出しは gHeaderTitle・gstrPGMID・実行日時。
''' </summary>
Public Class rptH0391MH
    Inherits SectionReport

    ''' <summary>
    ''' Index i pairs a field with the title, left edge, width and alignment at index i in New, and
    ''' each name must be a column of the DataTable set as DataSource.
    ''' </summary>
    Public Shared ReadOnly mstrFields() As String = {"LINE", "SDATE", "TENPO", "SIIRE", "DENP", "GYO", "JAN", "ERRTYPE", "ERRMSG"}

    Private Const FONT_NAME As String = "ＭＳ ゴシック"
    Private Const PRINT_WIDTH As Single = 10.89F    ' A4 横 11.69 － 左右余白 0.4×2（インチ）

    Public PageHeader As New PageHeader
    Public Detail As New Detail
    Public PageFooter As New PageFooter

    Public Sub New()
        ' Columns leave a 0.1-inch gap, e.g. LINE ends at 0.0 + 0.5 = 0.5 and SDATE starts at 0.6;
        ' ERRMSG is 10.89 − 6.4 = 4.49 wide, so it ends at the right margin.
        Dim sngLeft() As Single = {0.0F, 0.6F, 1.5F, 2.1F, 2.85F, 3.7F, 4.15F, 5.35F, 6.4F}
        Dim sngWidth() As Single = {0.5F, 0.8F, 0.5F, 0.65F, 0.75F, 0.35F, 1.1F, 1.0F, PRINT_WIDTH - 6.4F}
        ' Shared by titles and detail boxes so each title lines up with its values; only ERRTYPE
        ' and ERRMSG are left-aligned.
        Dim intAlign() As TextAlignment = {TextAlignment.Right, TextAlignment.Right, TextAlignment.Right, TextAlignment.Right,
                                           TextAlignment.Right, TextAlignment.Right, TextAlignment.Right, TextAlignment.Left, TextAlignment.Left}
        Dim strTitle() As String
        Dim i As Integer

        ' PRINT_WIDTH assumes the landscape A4 width, so orientation and the 0.4-inch side margins
        ' must stay in step with it.
        Me.PageSettings.Orientation = PageOrientation.Landscape
        Me.PageSettings.Margins.Left = 0.4F
        Me.PageSettings.Margins.Right = 0.4F
        Me.PageSettings.Margins.Top = 0.4F
        Me.PageSettings.Margins.Bottom = 0.4F
        Me.Document.Name = gstrPGMID

        ' Titles come from element 0 only, read once here, so that data must be filled before the
        ' report is created.
        With gudt帳票ヘッダー項目Data(0)
            strTitle = New String() {.mstrHeaderNm1, .mstrHeaderNm2, .mstrHeaderNm3, .mstrHeaderNm4, .mstrHeaderNm5,
                                     .mstrHeaderNm6, .mstrHeaderNm7, .mstrHeaderNm8, .mstrHeaderNm9}
        End With

        'ページヘッダー：タイトル・プログラムID・実行日時・列タイトル
        PageHeader.Height = 0.8F
        ' Centred between 2.0 and 8.89 inches, leaving room at the left for the program ID and at
        ' the right for the run date.
        PageHeader.Controls.Add(New Label With {.Text = gHeaderTitle, .Alignment = TextAlignment.Center,
                                                .Font = New Font(FONT_NAME, 14.0F, FontStyle.Bold),
                                                .Location = New PointF(2.0F, 0.0F), .Size = New SizeF(PRINT_WIDTH - 4.0F, 0.35F)})
        PageHeader.Controls.Add(New Label With {.Text = gstrPGMID, .Font = New Font(FONT_NAME, 9.0F),
                                                .Location = New PointF(0.0F, 0.1F), .Size = New SizeF(1.5F, 0.2F)})
        ' Starts at 10.89 − 2.0 = 8.89 so its right edge meets the printable width.
        PageHeader.Controls.Add(New ReportInfo With {.FormatString = "{RunDateTime:yyyy/MM/dd HH:mm}", .Alignment = TextAlignment.Right,
                                                     .Font = New Font(FONT_NAME, 9.0F),
                                                     .Location = New PointF(PRINT_WIDTH - 2.0F, 0.1F), .Size = New SizeF(2.0F, 0.2F)})
        For i = 0 To 8
            ' Titles run from 0.5 to 0.72 inches, just above the rule at 0.75 inside the 0.8-inch
            ' header.
            PageHeader.Controls.Add(New Label With {.Text = strTitle(i), .Alignment = intAlign(i), .Font = New Font(FONT_NAME, 9.0F),
                                                    .Location = New PointF(sngLeft(i), 0.5F), .Size = New SizeF(sngWidth(i), 0.22F)})
        Next
        PageHeader.Controls.Add(New Line With {.X1 = 0.0F, .Y1 = 0.75F, .X2 = PRINT_WIDTH, .Y2 = 0.75F})

        '明細：エラー行１行
        Detail.Height = 0.22F
        For i = 0 To 8
            ' Same left, width and alignment as the matching title, bound to the column named in
            ' mstrFields.
            Detail.Controls.Add(New TextBox With {.DataField = mstrFields(i), .Alignment = intAlign(i), .Font = New Font(FONT_NAME, 9.0F),
                                                  .Location = New PointF(sngLeft(i), 0.0F), .Size = New SizeF(sngWidth(i), 0.22F)})
        Next

        'ページフッター：ページ番号
        PageFooter.Height = 0.3F
        PageFooter.Controls.Add(New Line With {.X1 = 0.0F, .Y1 = 0.02F, .X2 = PRINT_WIDTH, .Y2 = 0.02F})
        ' Shows the current page and the total, e.g. 2 / 5, across the full width.
        PageFooter.Controls.Add(New ReportInfo With {.FormatString = "{PageNumber} / {PageCount}", .Alignment = TextAlignment.Center,
                                                     .Font = New Font(FONT_NAME, 9.0F),
                                                     .Location = New PointF(0.0F, 0.08F), .Size = New SizeF(PRINT_WIDTH, 0.2F)})

        Me.Sections.Add(PageHeader)
        Me.Sections.Add(Detail)
        Me.Sections.Add(PageFooter)
    End Sub

End Class
