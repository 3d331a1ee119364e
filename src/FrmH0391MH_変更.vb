Option Strict Off
Option Explicit On

''' <summary>画面定義の確認（F9）と変更（Shift+F9）。</summary>
Public Class FrmH0391MH_変更
    Inherits System.Windows.Forms.Form

    Public mXml画面定義 As CsvImportForm.XmlData
    Public gblnRead_only As Boolean
    Public gblnSetFlag As Boolean

End Class
