' GrapeCity ActiveReports（帳票エンジン）の代役。このプロジェクト用に書いたもので、本物の製品ではない。
' セクション（ページヘッダー・明細・ページフッター）と、その上に置くコントロール。位置と大きさはインチ。
Option Strict Off
Option Explicit On

Imports System.Text.RegularExpressions
Imports GrapeCity.ActiveReports.Document.Section

Namespace GrapeCity.ActiveReports.SectionReportModel

    ''' <summary>
    ''' Section and control models whose text comes only through GetText. A TextBox shows its column
    ''' value by Convert.ToString, without the OutputFormat formatting that the real ActiveReports
    ''' TextBox applies.
    ''' </summary>
    Public MustInherit Class Section
        Public Property Height As Single
        Public ReadOnly Property Controls As New List(Of ARControl)
    End Class

    ''' <summary>各ページの先頭に出るセクション。</summary>
    Public Class PageHeader
        Inherits Section
    End Class

    ''' <summary>データ１行ごとに出るセクション。</summary>
    Public Class Detail
        Inherits Section
    End Class

    ''' <summary>各ページの最下部に出るセクション。</summary>
    Public Class PageFooter
        Inherits Section
    End Class

    Public MustInherit Class ARControl
        Public Property Location As PointF
        Public Property Size As SizeF
    End Class

    ''' <summary>固定文字。</summary>
    Public Class Label
        Inherits ARControl
        Public Property Text As String = ""
        Public Property Font As Font = New Font("MS Gothic", 9.0F)
        Public Property Alignment As TextAlignment = TextAlignment.Left

        Friend Overridable Function GetText(ByVal drwData As DataRow, ByVal intPage As Integer, ByVal intPageCount As Integer, ByVal datRun As Date) As String
            Return Text
        End Function
    End Class

    ''' <summary>DataField の列の値（DataField が空なら Text）。</summary>
    Public Class TextBox
        Inherits Label
        Public Property DataField As String = ""

        Friend Overrides Function GetText(ByVal drwData As DataRow, ByVal intPage As Integer, ByVal intPageCount As Integer, ByVal datRun As Date) As String
            If DataField = "" OrElse drwData Is Nothing Then Return Text
            Return Convert.ToString(drwData(DataField))
        End Function
    End Class

    ''' <summary>FormatString の {PageNumber} {PageCount} {RunDateTime[:書式]} を埋める。</summary>
    Public Class ReportInfo
        Inherits Label
        Public Property FormatString As String = "{PageNumber}"

        Friend Overrides Function GetText(ByVal drwData As DataRow, ByVal intPage As Integer, ByVal intPageCount As Integer, ByVal datRun As Date) As String
            Dim strText As String = FormatString.Replace("{PageNumber}", CStr(intPage)).Replace("{PageCount}", CStr(intPageCount))
            Return Regex.Replace(strText, "\{RunDateTime(?::([^}]*))?\}",
                                 Function(m) datRun.ToString(If(m.Groups(1).Success, m.Groups(1).Value, "G")))
        End Function
    End Class

    ''' <summary>(X1,Y1)-(X2,Y2) の線。</summary>
    Public Class Line
        Inherits ARControl
        Public Property X1 As Single
        Public Property Y1 As Single
        Public Property X2 As Single
        Public Property Y2 As Single
    End Class

End Namespace
