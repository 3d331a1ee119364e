' GrapeCity ActiveReports（帳票エンジン）の代役。このプロジェクト用に書いたもので、本物の製品ではない。
' ビューアー：Document のページを画面の解像度で等倍にして上から順に並べて描き、スクロールで見る。
Option Strict Off
Option Explicit On

Imports GrapeCity.ActiveReports.Document
Imports GrapeCity.ActiveReports.Document.Section

Namespace GrapeCity.ActiveReports.Viewer.Win

    ''' <summary>
    ''' Draws all pages stacked at actual size, using the screen's horizontal DPI for both axes,
    ''' with scrolling only. The real ActiveReports Viewer also has a toolbar, zoom and page
    ''' navigation, which this stub lacks.
    ''' </summary>
    Public Class Viewer
        Inherits UserControl

        Private Const GAP As Integer = 12          ' ページの周りの余白（ピクセル）
        Private mobjDocument As SectionDocument

        Public Sub New()
            Me.DoubleBuffered = True
            Me.AutoScroll = True
            Me.BackColor = Color.DimGray
        End Sub

        Public Property Document As SectionDocument
            Get
                Return mobjDocument
            End Get
            Set(ByVal value As SectionDocument)
                mobjDocument = value
                Dim intWidth As Integer = 0
                Dim intHeight As Integer = GAP
                If value IsNot Nothing Then
                    Using g As Graphics = Me.CreateGraphics()
                        For Each objPage As Page In value.Pages
                            Dim rctPage As Rectangle = fncPageRect(objPage, intHeight, g.DpiX)
                            intWidth = Math.Max(intWidth, rctPage.Right + GAP)
                            intHeight = rctPage.Bottom + GAP
                        Next
                    End Using
                End If
                Me.AutoScrollMinSize = New Size(intWidth, intHeight)
                Me.Invalidate()
            End Set
        End Property

        ' ページの枠（スクロール前の座標、ピクセル）。
        Private Function fncPageRect(ByVal objPage As Page, ByVal intTop As Integer, ByVal sngDpi As Single) As Rectangle
            Return New Rectangle(GAP, intTop, CInt(objPage.Width * sngDpi), CInt(objPage.Height * sngDpi))
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            If mobjDocument Is Nothing Then Exit Sub
            Dim g As Graphics = e.Graphics
            Dim intTop As Integer = GAP
            For Each objPage As Page In mobjDocument.Pages
                Dim rctPage As Rectangle = fncPageRect(objPage, intTop, g.DpiX)
                intTop = rctPage.Bottom + GAP
                rctPage.Offset(Me.AutoScrollPosition)
                If Not rctPage.IntersectsWith(e.ClipRectangle) Then Continue For
                g.FillRectangle(Brushes.White, rctPage)
                g.DrawRectangle(Pens.Black, rctPage)
                g.TranslateTransform(rctPage.X, rctPage.Y)
                objPage.Draw(g, g.DpiX)
                g.ResetTransform()
            Next
        End Sub

    End Class

End Namespace
