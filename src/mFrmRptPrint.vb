Option Strict Off
Option Explicit On

Imports GrapeCity.ActiveReports.Export.Pdf
Imports GrapeCity.ActiveReports.Viewer.Win

''' <summary>
''' エラーリスト（F5 表示、F6 印刷、F7 PDF）。gintPrintType で動きが変わる。
'''   1: ビューアーに表示する（利用者が閉じる）
'''   2: gstrPrinterNm（空なら既定のプリンター）へ印刷する（画面は作らない）
'''   3: gobjCommDB.mstrCSV_Write_File_Name へ PDF を書く（画面は作らない）
''' 明細は gudtSITZM のエラー行（mintERR &lt;&gt; 0）で、F8（fncCSV_Write_Item）と同じ行・項目。
''' </summary>
Public Class mFrmRptPrint
    Inherits System.Windows.Forms.Form

    ''' <summary>Load で作った帳票。DataSource はエラー行１行につき１行の DataTable。</summary>
    Public mrptH0391MH As rptH0391MH

    ''' <summary>
    ''' Receives a document only when the report is displayed, not when it is printed or exported.
    ''' </summary>
    Private vwrReport As New Viewer

    Public Sub New()
        Me.Text = "エラーリスト"
        Me.ClientSize = New Size(1200, 760)
        Me.StartPosition = FormStartPosition.CenterParent
        vwrReport.Dock = DockStyle.Fill
        Me.Controls.Add(vwrReport)
    End Sub

    ''' <summary>
    ''' 印刷（2）と PDF（3）は画面を作らずに出力する。表示（1）だけ画面として開く。
    ''' 開いてすぐ閉じる画面があると、Mono ではそのあと本体フォームにキーが届かなくなる。
    ''' </summary>
    Public Shadows Function ShowDialog() As DialogResult
        ' Returns OK even when output failed, since sub帳票出力 catches and reports its own errors.
        If gintPrintType = 2 OrElse gintPrintType = 3 Then
            sub帳票出力()
            Return DialogResult.OK
        End If
        ' Any other type opens the form, and output then runs from Load.
        Return MyBase.ShowDialog()
    End Function

    Private Sub mFrmRptPrint_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Load fires only on this shown path, so printing and PDF output are not produced a second
        ' time.
        sub帳票出力()
    End Sub

    ''' <summary>gintPrintType に従って帳票を表示・印刷・PDF 出力する。</summary>
    Private Sub sub帳票出力()
        Me.Text = gHeaderTitle & " エラーリスト（" & gstrPGMID & "）"
        Try
            mrptH0391MH = New rptH0391MH
            mrptH0391MH.DataSource = fncエラーData作成()
            ' Run lays out the pages before the document is printed, exported or handed to the
            ' viewer.
            mrptH0391MH.Run()
            Select Case gintPrintType
                Case 2
                    mrptH0391MH.Document.Printer.PrinterName = Trim(gstrPrinterNm)
                    mrptH0391MH.Document.Print(False, False)
                Case 3
                    Dim objPdf As New PdfExport
                    objPdf.Export(mrptH0391MH.Document, gobjCommDB.mstrCSV_Write_File_Name)
                Case Else
                    ' Type 1 and any unexpected value fall here and display the report.
                    vwrReport.Document = mrptH0391MH.Document
            End Select
        Catch ex As Exception
            ' Errors are logged and shown but not rethrown, so the caller cannot tell success from
            ' failure.
            gobjCommDB.psbログ出力ERR_LOG(gstrPGMID, "エラーリスト出力エラー", ex)
            MsgBox("エラーリストを出力できませんでした。" & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        End Try
    End Sub

    ''' <summary>gudtSITZM(1..) のうち mintERR &lt;&gt; 0 の行を、F8 の CSV と同じ項目で表にする。</summary>
    Private Function fncエラーData作成() As DataTable
        ' Column names must match rptH0391MH.mstrFields, which binds each detail box by name.
        Dim dtbData As New DataTable(gstrPGMID)
        Dim i As Integer

        With dtbData.Columns
            .Add("LINE", GetType(Integer))
            .Add("SDATE", GetType(Integer))
            .Add("TENPO", GetType(Integer))
            .Add("SIIRE", GetType(Integer))
            .Add("DENP", GetType(Integer))
            .Add("GYO", GetType(Integer))
            .Add("JAN", GetType(Long))
            .Add("ERRTYPE", GetType(String))
            .Add("ERRMSG", GetType(String))
        End With
        ' With no data the report still runs, with headings and no rows.
        If gudtSITZM Is Nothing Then Return dtbData
        ' Element 0 is skipped; LINE is the array index i itself.
        For i = 1 To UBound(gudtSITZM)
            With gudtSITZM(i)
                If .mintERR <> 0 Then
                    ' mintERR 9 is labelled 未処理エラー and every other nonzero value 処理エラー, e.g. 3
                    ' gives 処理エラー.
                    dtbData.Rows.Add(i, .mintSDATE, .mintTENPO, .mintSIIRE, .mintDENP, .mintGYO, .mlngJAN,
                                     If(.mintERR = 9, "未処理エラー", "処理エラー"), .mstrErr)
                End If
            End With
        Next i
        Return dtbData
    End Function

End Class
