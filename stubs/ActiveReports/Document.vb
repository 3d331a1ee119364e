' GrapeCity ActiveReports（帳票エンジン）の代役。このプロジェクト用に書いたもので、本物の製品ではない。
' Run() で出来たページ（文字と線、位置はインチ）と、その印刷（System.Drawing.Printing）。
Option Strict Off
Option Explicit On

Imports System.Drawing.Printing
Imports GrapeCity.ActiveReports.Document.Section

Namespace GrapeCity.ActiveReports.Document

    Public Class SectionDocument
        Public Property Name As String = "Report"
        Public ReadOnly Property Pages As New List(Of Page)
        Public ReadOnly Property Printer As New Printer

        Private mintPrintPage As Integer

        ''' <summary>Printer.PrinterName（空なら既定のプリンター）へ全ページを印刷する。ダイアログで取り消したら False。</summary>
        Public Function Print(ByVal showPrintDialog As Boolean, ByVal showPrintProgressDialog As Boolean) As Boolean
            If Pages.Count = 0 Then Return False
            Using objPrint As New PrintDocument
                objPrint.DocumentName = Name
                If Printer.PrinterName <> "" Then
                    ' 無い名前を PrinterName に入れると Mono は NullReferenceException を出すので、先に調べる。
                    Dim blnFound As Boolean = False
                    For Each strName As String In PrinterSettings.InstalledPrinters
                        If strName = Printer.PrinterName Then blnFound = True
                    Next
                    If Not blnFound Then Throw New InvalidOperationException("プリンター「" & Printer.PrinterName & "」がありません。")
                    objPrint.PrinterSettings.PrinterName = Printer.PrinterName
                End If
                If Not objPrint.PrinterSettings.IsValid Then Throw New InvalidOperationException("使えるプリンターがありません。")
                ' 用紙は１ページ目の大きさそのもの（横長なら横長の用紙）。Landscape を使うと、Mono は
                ' ２ページ目から縦長の面に描いて右側が切れる。
                objPrint.DefaultPageSettings.PaperSize = New PaperSize("Report", CInt(Pages(0).Width * 100), CInt(Pages(0).Height * 100))
                If Not showPrintProgressDialog Then objPrint.PrintController = New StandardPrintController
                If showPrintDialog Then
                    Using dlgPrint As New PrintDialog
                        dlgPrint.Document = objPrint
                        If dlgPrint.ShowDialog() <> DialogResult.OK Then Return False
                    End Using
                End If
                AddHandler objPrint.PrintPage, AddressOf subPrintPage
                mintPrintPage = 0
                objPrint.Print()
            End Using
            Return True
        End Function

        Private Sub subPrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)
            ' 単位はポイント（Mono の印刷では、文字の位置が PageUnit によらずポイントで扱われるため）。
            Dim g As Graphics = e.Graphics
            g.PageUnit = GraphicsUnit.Point
            ' 原点は印刷可能領域の左上（HardMargin は 1/100 インチ）なので、用紙の左上へ戻す。
            g.TranslateTransform(-e.PageSettings.HardMarginX * 0.72F, -e.PageSettings.HardMarginY * 0.72F)
            Pages(mintPrintPage).Draw(g, 72.0F)
            mintPrintPage += 1
            e.HasMorePages = mintPrintPage < Pages.Count
        End Sub
    End Class

End Namespace

Namespace GrapeCity.ActiveReports.Document.Section

    Public Enum TextAlignment
        Left
        Center
        Right
    End Enum

    Public Enum PageOrientation
        Portrait
        Landscape
    End Enum

    Public Class Margins
        Public Property Top As Single = 1.0F
        Public Property Bottom As Single = 1.0F
        Public Property Left As Single = 1.0F
        Public Property Right As Single = 1.0F
    End Class

    ''' <summary>用紙は A4（8.27×11.69 インチ）。</summary>
    Public Class PageSettings
        Public Property Orientation As PageOrientation = PageOrientation.Portrait
        Public ReadOnly Property Margins As New Margins
    End Class

    Public Class Printer
        Public Property PrinterName As String = ""
    End Class

    ''' <summary>１ページ分の文字と線。Width・Height はインチ。</summary>
    Public Class Page
        Public ReadOnly Property Width As Single
        Public ReadOnly Property Height As Single
        ''' <summary>
        ''' This stub keeps only text and lines for a page, while ActiveReports pages can also carry
        ''' pictures and other drawn items.
        ''' </summary>
        Friend ReadOnly Texts As New List(Of PageText)
        Friend ReadOnly Lines As New List(Of PageLine)

        Friend Sub New(ByVal sngWidth As Single, ByVal sngHeight As Single)
            Width = sngWidth
            Height = sngHeight
        End Sub

        ''' <summary>
        ''' 原点を用紙の左上、１インチを sngScale（ワールド単位）として描く。
        ''' Mono（libgdiplus）は PageUnit が Inch だと文字の位置を換算しないので、換算はここでする。
        ''' </summary>
        Friend Sub Draw(ByVal g As Graphics, ByVal sngScale As Single)
            Using penLine As New Pen(Color.Black, 0.01F * sngScale)
                For Each objLine As PageLine In Lines
                    g.DrawLine(penLine, objLine.P1.X * sngScale, objLine.P1.Y * sngScale, objLine.P2.X * sngScale, objLine.P2.Y * sngScale)
                Next
            End Using
            For Each objText As PageText In Texts
                Dim rctText As New RectangleF(objText.Rect.X * sngScale, objText.Rect.Y * sngScale,
                                              objText.Rect.Width * sngScale, objText.Rect.Height * sngScale)
                Using fntText As New Font(objText.Font.FontFamily, objText.Font.SizeInPoints * sngScale / 72.0F, objText.Font.Style, GraphicsUnit.World),
                      fmt As New StringFormat(StringFormatFlags.NoWrap)
                    fmt.Alignment = CType(objText.Alignment, StringAlignment)   ' Left/Center/Right = Near/Center/Far
                    fmt.LineAlignment = StringAlignment.Center
                    g.DrawString(objText.Text, fntText, Brushes.Black, rctText, fmt)
                End Using
            Next
        End Sub
    End Class

    Friend Class PageText
        Friend Rect As RectangleF
        Friend Text As String
        Friend Font As Font
        Friend Alignment As TextAlignment
    End Class

    Friend Class PageLine
        Friend P1 As PointF
        Friend P2 As PointF
    End Class

End Namespace
