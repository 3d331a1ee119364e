Option Strict Off
Option Explicit On

''' <summary>エラーリスト（F5 表示、F6 印刷、F7 PDF）。</summary>
Public Class mFrmRptPrint
    Inherits System.Windows.Forms.Form

End Class
