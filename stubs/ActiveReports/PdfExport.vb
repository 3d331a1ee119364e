' GrapeCity ActiveReports（帳票エンジン）の代役。このプロジェクト用に書いたもので、本物の製品ではない。
' ページを PDF に書く。日本語は埋め込まないフォント HeiseiKakuGo-W5（Adobe-Japan1、UniJIS-UCS2-H）で、
' 文字列は UCS-2 ビッグエンディアンの16進で書く。
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text
Imports System.Globalization
Imports GrapeCity.ActiveReports.Document
Imports GrapeCity.ActiveReports.Document.Section

Namespace GrapeCity.ActiveReports.Export.Pdf

    Public Class PdfExport

        Public Sub Export(ByVal document As SectionDocument, ByVal filePath As String)
            ' オブジェクト 1:Catalog 2:Pages 3:Type0 フォント 4:CIDFont 5:FontDescriptor、6 から各ページと内容
            Dim lstObj As New List(Of String)
            Dim strKids As New StringBuilder
            For intPage As Integer = 0 To document.Pages.Count - 1
                strKids.Append(CStr(6 + intPage * 2) & " 0 R ")
            Next
            lstObj.Add("<< /Type /Catalog /Pages 2 0 R >>")
            lstObj.Add("<< /Type /Pages /Kids [" & strKids.ToString() & "] /Count " & document.Pages.Count & " >>")
            ' Every text is written in this one Japanese font, whatever font the report control
            ' names, unlike ActiveReports, which exports text in the report's own fonts.
            lstObj.Add("<< /Type /Font /Subtype /Type0 /BaseFont /HeiseiKakuGo-W5-UniJIS-UCS2-H /Encoding /UniJIS-UCS2-H /DescendantFonts [4 0 R] >>")
            lstObj.Add("<< /Type /Font /Subtype /CIDFontType0 /BaseFont /HeiseiKakuGo-W5" &
                       " /CIDSystemInfo << /Registry (Adobe) /Ordering (Japan1) /Supplement 2 >>" &
                       " /FontDescriptor 5 0 R /DW 1000 /W [1 95 500 231 632 500] >>")
            lstObj.Add("<< /Type /FontDescriptor /FontName /HeiseiKakuGo-W5 /Flags 4 /FontBBox [-92 -250 1010 922]" &
                       " /ItalicAngle 0 /Ascent 880 /Descent -120 /CapHeight 737 /StemV 114 >>")
            For intPage As Integer = 0 To document.Pages.Count - 1
                Dim objPage As Page = document.Pages(intPage)
                Dim strContent As String = fncContent(objPage)
                lstObj.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 " & fncNum(objPage.Width * 72) & " " & fncNum(objPage.Height * 72) & "]" &
                           " /Resources << /Font << /F1 3 0 R >> >> /Contents " & CStr(7 + intPage * 2) & " 0 R >>")
                lstObj.Add("<< /Length " & strContent.Length & " >>" & vbLf & "stream" & vbLf & strContent & "endstream")
            Next

            ' 中身はすべて ASCII なので、文字数がそのままバイト位置になる。
            Dim strPdf As New StringBuilder("%PDF-1.4" & vbLf)
            Dim lstOffset As New List(Of Integer)
            For intObj As Integer = 0 To lstObj.Count - 1
                lstOffset.Add(strPdf.Length)
                strPdf.Append(CStr(intObj + 1) & " 0 obj" & vbLf & lstObj(intObj) & vbLf & "endobj" & vbLf)
            Next
            Dim intXref As Integer = strPdf.Length
            strPdf.Append("xref" & vbLf & "0 " & CStr(lstObj.Count + 1) & vbLf & "0000000000 65535 f " & vbLf)
            For Each intOffset As Integer In lstOffset
                strPdf.Append(intOffset.ToString("0000000000") & " 00000 n " & vbLf)
            Next
            strPdf.Append("trailer" & vbLf & "<< /Size " & CStr(lstObj.Count + 1) & " /Root 1 0 R >>" & vbLf &
                          "startxref" & vbLf & intXref & vbLf & "%%EOF" & vbLf)
            File.WriteAllBytes(filePath, Encoding.ASCII.GetBytes(strPdf.ToString()))
        End Sub

        ' ページの線と文字を PDF の描画命令にする（PDF は左下原点、単位はポイント）。
        Private Function fncContent(ByVal objPage As Page) As String
            Dim sngH As Single = objPage.Height * 72
            Dim strOut As New StringBuilder
            strOut.Append("0.72 w" & vbLf)
            For Each objLine As PageLine In objPage.Lines
                strOut.Append(fncNum(objLine.P1.X * 72) & " " & fncNum(sngH - objLine.P1.Y * 72) & " m " &
                              fncNum(objLine.P2.X * 72) & " " & fncNum(sngH - objLine.P2.Y * 72) & " l S" & vbLf)
            Next
            For Each objText As PageText In objPage.Texts
                If objText.Text = "" Then Continue For
                Dim sngSize As Single = objText.Font.SizeInPoints
                Dim sngX As Single = objText.Rect.X * 72
                Dim sngW As Single = objText.Rect.Width * 72
                Dim sngTop As Single = sngH - objText.Rect.Y * 72
                Dim sngBoxH As Single = objText.Rect.Height * 72
                Dim sngTextW As Single = fncTextWidth(objText.Text) * sngSize
                Select Case objText.Alignment
                    Case TextAlignment.Center : sngX += (sngW - sngTextW) / 2
                    Case TextAlignment.Right : sngX += sngW - sngTextW
                End Select
                ' 枠の縦中央に、字面（高さ 0.88＋0.12 em）の中央を合わせる。
                Dim sngBase As Single = sngTop - sngBoxH / 2 - sngSize * 0.38F
                Dim strBold As String = If(objText.Font.Bold, "2 Tr " & fncNum(sngSize * 0.03F) & " w ", "")
                ' 枠の外へはみ出す部分は切り取る。
                strOut.Append("q " & fncNum(objText.Rect.X * 72) & " " & fncNum(sngTop - sngBoxH) & " " & fncNum(sngW) & " " & fncNum(sngBoxH) & " re W n" &
                              " BT " & strBold & "/F1 " & fncNum(sngSize) & " Tf " & fncNum(sngX) & " " & fncNum(sngBase) & " Td <" & fncHex(objText.Text) & "> Tj ET Q" & vbLf)
            Next
            Return strOut.ToString()
        End Function

        ' 文字列の幅（em）。ASCII と半角カナは 0.5、ほかは 1。
        Private Function fncTextWidth(ByVal strText As String) As Single
            Dim sngW As Single = 0
            For Each chrText As Char In strText
                Dim intCode As Integer = AscW(chrText)
                If intCode < &H80 OrElse (intCode >= &HFF61 AndAlso intCode <= &HFF9F) Then sngW += 0.5F Else sngW += 1.0F
            Next
            Return sngW
        End Function

        Private Function fncHex(ByVal strText As String) As String
            Dim strOut As New StringBuilder
            For Each chrText As Char In strText
                strOut.Append((AscW(chrText) And &HFFFF).ToString("X4"))
            Next
            Return strOut.ToString()
        End Function

        Private Function fncNum(ByVal sngValue As Single) As String
            Return sngValue.ToString("0.##", CultureInfo.InvariantCulture)
        End Function

    End Class

End Namespace
