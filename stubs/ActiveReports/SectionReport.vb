' GrapeCity ActiveReports（帳票エンジン）の代役。このプロジェクト用に書いたもので、本物の製品ではない。
' セクションレポート：Run() で DataSource（DataTable）の行をページに割り付け、Document.Pages を作る。
Option Strict Off
Option Explicit On

Imports GrapeCity.ActiveReports.Document
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.SectionReportModel

Namespace GrapeCity.ActiveReports

    ''' <summary>
    ''' Lays out pages in a fixed A4 size, swapped for landscape, and takes rows only from a
    ''' DataTable and only the first page header, detail and page footer section. The real
    ''' ActiveReports SectionReport also binds other data sources such as a DataSet or DataView,
    ''' handles further section kinds such as report and group headers, and raises section events.
    ''' None of this happens here.
    ''' </summary>
    Public Class SectionReport
        Private Const A4_WIDTH As Single = 8.27F
        Private Const A4_HEIGHT As Single = 11.69F

        Public ReadOnly Property Sections As New List(Of SectionReportModel.Section)
        Public Property DataSource As Object
        Public ReadOnly Property PageSettings As New PageSettings
        Public ReadOnly Property Document As New SectionDocument

        ''' <summary>
        ''' 各ページ：上余白から PageHeader、入るだけの Detail（DataSource の１行ずつ）、下余白の上に PageFooter。
        ''' </summary>
        Public Sub Run()
            Dim objHeader As Section = Sections.Find(Function(s) TypeOf s Is PageHeader)
            Dim objDetail As Section = Sections.Find(Function(s) TypeOf s Is Detail)
            Dim objFooter As Section = Sections.Find(Function(s) TypeOf s Is PageFooter)
            Dim sngWidth As Single = A4_WIDTH
            Dim sngHeight As Single = A4_HEIGHT
            If PageSettings.Orientation = PageOrientation.Landscape Then
                sngWidth = A4_HEIGHT
                sngHeight = A4_WIDTH
            End If
            Dim objMargins As Margins = PageSettings.Margins
            Dim sngTop As Single = objMargins.Top + fncHeight(objHeader)
            Dim sngFooterTop As Single = sngHeight - objMargins.Bottom - fncHeight(objFooter)

            Dim lstRows As New List(Of DataRow)
            Dim dtbData As DataTable = TryCast(DataSource, DataTable)
            If dtbData IsNot Nothing Then
                For Each drwData As DataRow In dtbData.Rows
                    lstRows.Add(drwData)
                Next
            End If
            Dim intPerPage As Integer = lstRows.Count
            If fncHeight(objDetail) > 0 Then intPerPage = Math.Max(1, CInt(Math.Floor((sngFooterTop - sngTop) / objDetail.Height + 0.0001)))
            Dim intPageCount As Integer = 1
            If lstRows.Count > 0 Then intPageCount = CInt(Math.Ceiling(lstRows.Count / intPerPage))

            Dim datRun As Date = Now
            Document.Pages.Clear()
            For intPage As Integer = 1 To intPageCount
                Dim objPage As New Page(sngWidth, sngHeight)
                subPut(objPage, objHeader, objMargins.Left, objMargins.Top, Nothing, intPage, intPageCount, datRun)
                Dim sngY As Single = sngTop
                For intRow As Integer = (intPage - 1) * intPerPage To Math.Min(intPage * intPerPage, lstRows.Count) - 1
                    subPut(objPage, objDetail, objMargins.Left, sngY, lstRows(intRow), intPage, intPageCount, datRun)
                    sngY += objDetail.Height
                Next
                subPut(objPage, objFooter, objMargins.Left, sngFooterTop, Nothing, intPage, intPageCount, datRun)
                Document.Pages.Add(objPage)
            Next
        End Sub

        Private Function fncHeight(ByVal objSection As Section) As Single
            If objSection Is Nothing Then Return 0
            Return objSection.Height
        End Function

        ' セクションのコントロールを (sngX, sngY) を左上としてページに置く。
        Private Sub subPut(ByVal objPage As Page, ByVal objSection As Section, ByVal sngX As Single, ByVal sngY As Single,
                           ByVal drwData As DataRow, ByVal intPage As Integer, ByVal intPageCount As Integer, ByVal datRun As Date)
            If objSection Is Nothing Then Exit Sub
            For Each objControl As ARControl In objSection.Controls
                If TypeOf objControl Is Line Then
                    Dim objLine As Line = objControl
                    objPage.Lines.Add(New PageLine With {.P1 = New PointF(sngX + objLine.X1, sngY + objLine.Y1), .P2 = New PointF(sngX + objLine.X2, sngY + objLine.Y2)})
                ElseIf TypeOf objControl Is SectionReportModel.Label Then
                    Dim objLabel As SectionReportModel.Label = objControl
                    objPage.Texts.Add(New PageText With {
                        .Rect = New RectangleF(sngX + objLabel.Location.X, sngY + objLabel.Location.Y, objLabel.Size.Width, objLabel.Size.Height),
                        .Text = objLabel.GetText(drwData, intPage, intPageCount, datRun),
                        .Font = objLabel.Font, .Alignment = objLabel.Alignment})
                End If
            Next
        End Sub
    End Class

End Namespace
