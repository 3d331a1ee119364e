Option Strict Off
Option Explicit On

''' <summary>F5 to F8 after a read with one good and two error lines (the file choice dialogs left out).</summary>
Public Class OutputTests
    Private Shared Function ReadWithTwoErrorLines() As CsvImportForm
        ResetData()
        Prepare(ReadTests.Header &
                "1,20261210,,5001,1,1,4901234567894,,1,3,150,100,300,1,0,0,0" & vbLf &
                "1,20261210,,5001,2,1,4901234567894,,99,1,150,100,100,1,0,0,0" & vbLf &
                "1,20261340,,5001,3,1,4901234567894,,1,1,150,100,100,1,0,0,0" & vbLf)
        Dim form = Start()
        Press(form, 10)
        gobjCommDB.mstrCSV_Write_File_Name = Path.Combine(Work, "CSV", "errors.out")
        Return form
    End Function

    <Fact>
    Public Sub CsvHasTheTitlesAndOneRowPerErrorLine()
        Dim form = ReadWithTwoErrorLines()
        Assert.True(Invoke(form, "fncCSV_Write_Head"))
        Assert.True(Invoke(form, "fncCSV_Write_Item"))
        Assert.Equal(New String() {"仕入ＣＳＶ取込処理(H0391MH)", "", "ライン,処理日,店舗,仕入先,伝票番号,行,商品,エラータイプ,",
                                   "2,20261210,1,0,5001,2,4901234567894,処理エラー,,部門(99),",
                                   "3,20261340,1,0,5001,3,4901234567894,未処理エラー,,処理日付(DATE),伝票日付(DATE),"},
                     File.ReadAllLines(gobjCommDB.mstrCSV_Write_File_Name))
        Press(form, 1)
    End Sub

    <Fact>
    Public Sub PdfHoldsTheErrorRows()
        Dim form = ReadWithTwoErrorLines()
        ' Print type 3 makes the report form write a PDF to the output name.
        gintPrintType = 3
        Using report As New mFrmRptPrint
            report.ShowDialog()
        End Using
        Dim pdf = gobjCommDB.mstrCSV_Write_File_Name
        Assert.StartsWith("%PDF", File.ReadAllText(pdf))
        ' Needs pdftotext on the path; the trailing - sends the text to standard output.
        Dim p = Process.Start(New ProcessStartInfo("pdftotext", "-layout """ & pdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim text = p.StandardOutput.ReadToEnd()
        Assert.Contains("部門(99)", text)
        Assert.Contains("未処理エラー", text)
        Press(form, 1)
    End Sub

    <Fact>
    Public Sub ScreenReportHasOneRowPerErrorLine()
        Dim form = ReadWithTwoErrorLines()
        ' Print type 1 shows the report on screen, and its data table holds line numbers 2 and 3
        ' only.
        gintPrintType = 1
        Using report As New mFrmRptPrint
            report.Show()
            Application.DoEvents()
            Assert.Equal(New Integer() {2, 3}, CType(report.mrptH0391MH.DataSource, DataTable).Rows.Cast(Of DataRow).Select(Function(r) CInt(r("LINE"))).ToArray())
        End Using
        Press(form, 1)
    End Sub
End Class
