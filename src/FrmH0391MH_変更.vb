Option Strict Off
Option Explicit On

''' <summary>
''' 画面定義の確認（F9：gblnRead_only = True）と変更（Shift+F9：gblnRead_only = False）。
''' XmlData の全フィールドを宣言順に「項目名・定義行」の 2 列で表示する。
''' 確認では本体フォームの現在の定義を表示し、変更では呼び出し側が mXml画面定義 に写した定義を編集する。
''' 保存すると本体の定義に戻して subXml_to_項目Data で再変換し、定義ファイルを書き込み、gblnSetFlag を立てる。
''' </summary>
Public Class FrmH0391MH_変更
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Check mode replaces this on Load with the main form's definition, and edit mode shows
    ''' whatever the caller assigned before showing the form. Because XmlData is a structure, edits
    ''' stay in this copy until save assigns it back to the main form.
    ''' </summary>
    Public mXml画面定義 As CsvImportForm.XmlData
    Public gblnRead_only As Boolean
    ''' <summary>
    ''' Only a successful save sets this, and it is never cleared here, so the caller can read it
    ''' after the form closes to tell whether the definition file was rewritten.
    ''' </summary>
    Public gblnSetFlag As Boolean

    Private grd定義 As New DataGridView
    Private WithEvents btn保存 As New Button
    Private WithEvents btn閉じる As New Button

    Public Sub New()
        Me.ClientSize = New Size(800, 600)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MinimizeBox = False
        With grd定義
            .Location = New Point(8, 8)
            .Size = New Size(784, 548)
            .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            ' Rows stay fixed at one per XmlData field, and save walks every row and writes it
            ' back by name.
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToResizeRows = False
            .RowHeadersVisible = False
            .SelectionMode = DataGridViewSelectionMode.CellSelect
            .Columns.Add("col項目", "項目")
            .Columns.Add("col定義", "定義")
            ' The item column holds the field name that save passes to GetField, so it must stay
            ' uneditable.
            .Columns(0).ReadOnly = True
            .Columns(0).Width = 180
            .Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            ' 定義行は空白で桁をそろえているので等幅フォントで表示する。
            .Columns(1).DefaultCellStyle.Font = New Font("ＭＳ ゴシック", 10.0!)
            ' Sorting is off so rows keep the declaration order given by fnc定義項目.
            .Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable
        End With
        btn保存.Text = "保存"
        btn保存.Location = New Point(616, 564)
        btn保存.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        btn閉じる.Text = "閉じる"
        btn閉じる.Location = New Point(712, 564)
        btn閉じる.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        ' Esc closes without saving; nothing is written unless 保存 is clicked.
        Me.CancelButton = btn閉じる
        Me.Controls.Add(grd定義)
        Me.Controls.Add(btn保存)
        Me.Controls.Add(btn閉じる)
    End Sub

    Private Sub FrmH0391MH_変更_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' F9 は定義を写さずに開くので、確認のときは本体の現在の定義を表示する。
        If gblnRead_only Then
            mXml画面定義 = fnc本体Form().mXml画面定義
        End If
        Me.Text = If(gblnRead_only, "定義確認", "定義変更")
        ' In check mode the whole grid is read-only and save is hidden, so the form has no path
        ' that writes.
        grd定義.ReadOnly = gblnRead_only
        btn保存.Visible = Not gblnRead_only

        grd定義.Rows.Clear()
        For Each fldXml As Reflection.FieldInfo In fnc定義項目()
            ' Each row pairs a field name with that field's current value read from the structure.
            grd定義.Rows.Add(fldXml.Name, fldXml.GetValue(mXml画面定義))
        Next
    End Sub

    Private Sub btn保存_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn保存.Click
        Dim frmMain As CsvImportForm = fnc本体Form()

        ' 構造体は ValueType の変数に箱詰めしてから SetValue する（Object 変数だと VB が複製して書き換えが失われる）。
        grd定義.EndEdit()
        Dim objXml As ValueType = mXml画面定義
        ' Each row's field is found by the name in column 0 and given the text of column 1 as a
        ' String.
        For Each rowXml As DataGridViewRow In grd定義.Rows
            GetType(CsvImportForm.XmlData).GetField(CStr(rowXml.Cells(0).Value)).SetValue(objXml, CStr(rowXml.Cells(1).Value))
        Next
        mXml画面定義 = DirectCast(objXml, CsvImportForm.XmlData)

        ' The file is overwritten, not appended, with the main form's Shift_JIS encoding and
        ' serializer; an exception here leaves the main form's definition and the flag unchanged.
        Using sw As New System.IO.StreamWriter(frmMain.mstrXml画面定義_File, False, frmMain.Shift_JIS)
            frmMain.serializer.Serialize(sw, mXml画面定義)
        End Using
        frmMain.mXml画面定義 = mXml画面定義
        ' This must follow the assignment above so the conversion works from the newly saved
        ' definition.
        frmMain.subXml_to_項目Data()

        gblnSetFlag = True
        Me.Close()
    End Sub

    Private Sub btn閉じる_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn閉じる.Click
        Me.Close()
    End Sub

    ''' <summary>本体フォーム（本体は ShowDialog() を所有者なしで呼ぶので Application.OpenForms から探す）。</summary>
    Private Function fnc本体Form() As CsvImportForm
        ' Returns the first open CsvImportForm, or Nothing when none is open.
        For Each frm As Form In Application.OpenForms
            If TypeOf frm Is CsvImportForm Then Return DirectCast(frm, CsvImportForm)
        Next
        Return Nothing
    End Function

    ''' <summary>XmlData の全フィールドを宣言順（メタデータ順）に返す。</summary>
    Private Function fnc定義項目() As Reflection.FieldInfo()
        Dim fldXml() As Reflection.FieldInfo = GetType(CsvImportForm.XmlData).GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
        ' GetFields does not guarantee declaration order, so fields are sorted by metadata token;
        ' a field declared earlier has the smaller token and comes first.
        Array.Sort(fldXml, Function(a, b) a.MetadataToken.CompareTo(b.MetadataToken))
        Return fldXml
    End Function

End Class
