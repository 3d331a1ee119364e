Option Strict Off
Option Explicit On

''' <summary>
''' 対象店舗の選択：店舗マスターの店舗を mudtTENPO_SET(0..mintTenpo_Max-1) に持ち、チェックされた店舗に blnTSEL を立てる。
''' FrmH0391MH_設定 の中に表示される。
''' </summary>
Public Class Frm店舗選択
    Inherits System.Windows.Forms.UserControl

    Public Structure udtTENPO_SET
        Dim intCd As Integer
        Dim strName As String
        Dim blnTSEL As Boolean
    End Structure

    Public mcnnMate As Npgsql.NpgsqlConnection
    Public gobjcommDB As clsCommDB.mclsCommDB
    Public mintTenpo_Max As Integer
    ''' <summary>
    ''' subProc_Ｇ全解除 fills this array, and index i matches list item i, which ItemCheck relies on.
    ''' </summary>
    Public mudtTENPO_SET() As udtTENPO_SET

    Private grpTenpo As New GroupBox
    Private WithEvents lstTenpo As New CheckedListBox

    Public Sub New()
        Me.Size = New Size(360, 320)
        grpTenpo.Dock = DockStyle.Fill
        lstTenpo.Dock = DockStyle.Fill
        lstTenpo.CheckOnClick = True
        grpTenpo.Controls.Add(lstTenpo)
        Me.Controls.Add(grpTenpo)
    End Sub

    Public Property mstr名称 As String
        Get
            Return grpTenpo.Text
        End Get
        Set(ByVal value As String)
            grpTenpo.Text = value
        End Set
    End Property

    ''' <summary>全解除：店舗マスターを読み直し、すべてのチェックを外す。</summary>
    Public Sub subProc_Ｇ全解除()
        ' The query uses this control's own mcnnMate field, not the Globals connection, so the
        ' caller must set it first; rows come back ordered by cd.
        Dim dtbTenpo As DataTable = clsCommDB.mclsCommDB.fncSelect(mcnnMate, "SELECT cd, name FROM tenpomf WHERE kaisya = @p0 ORDER BY cd", gintIni会社)
        mintTenpo_Max = dtbTenpo.Rows.Count
        ' ReDim with mintTenpo_Max as upper bound leaves one spare element, and the fresh array
        ' clears every blnTSEL, matching the unchecked items.
        ReDim mudtTENPO_SET(mintTenpo_Max)
        lstTenpo.Items.Clear()
        For I As Integer = 0 To mintTenpo_Max - 1
            mudtTENPO_SET(I).intCd = CInt(dtbTenpo.Rows(I)("cd"))
            mudtTENPO_SET(I).strName = CStr(dtbTenpo.Rows(I)("name"))
            ' Example: cd 7 with name A shows as "7 A"; "####0" always prints at least one digit.
            lstTenpo.Items.Add(Format(mudtTENPO_SET(I).intCd, "####0") & " " & mudtTENPO_SET(I).strName, False)
        Next
    End Sub

    Private Sub lstTenpo_ItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs) Handles lstTenpo.ItemCheck
        ' ItemCheck fires before the state changes, so NewValue, not the item's current state, is
        ' stored.
        mudtTENPO_SET(e.Index).blnTSEL = (e.NewValue = CheckState.Checked)
    End Sub

End Class
