Option Strict Off
Option Explicit On

Namespace frmMASTER_GET

    ''' <summary>
    ''' マスター検索：mintInMaster のマスター（14:担当者）のコードと名称を一覧し、選ばれたコードを
    ''' mlngOutCD に、選ばれたかを mblnOutFlag に返す。
    ''' </summary>
    Public Class mfrmMASTER_GET
        Inherits System.Windows.Forms.Form

        Public mobjCmn As clsCommDB.mclsCommDB
        ''' <summary>
        ''' Used by the list query in Load, so it must be set before the form is shown.
        ''' </summary>
        Public mcnnMate As Npgsql.NpgsqlConnection
        Public mblnInCond1_Flag As Boolean
        Public mstrInCond1_Name As String
        Public mlngInCond1_From As Long
        Public mlngInCond1_To As Long
        Public mblnInCond2_Flag As Boolean
        Public mstrInCond2_Name As String
        Public mlngInCond2_From As Long
        Public mlngInCond2_To As Long
        ''' <summary>
        ''' Only 14 loads a list; any other value leaves the grid empty, so nothing can be chosen.
        ''' </summary>
        Public mintInMaster As Integer
        Public mintInKaisya As Integer
        Public mblnOutFlag As Boolean
        ''' <summary>
        ''' Meaningful only when mblnOutFlag is True; Load does not reset it, so after a cancel it
        ''' still holds any earlier choice.
        ''' </summary>
        Public mlngOutCD As Long

        Private WithEvents dgvList As New DataGridView
        Private WithEvents btnOK As New Button
        ''' <summary>
        ''' Needs no handler: its DialogResult of Cancel closes the dialog, leaving mblnOutFlag
        ''' False.
        ''' </summary>
        Private btnCancel As New Button

        Public Sub New()
            Me.Text = "マスター検索"
            Me.Size = New Size(420, 460)
            Me.StartPosition = FormStartPosition.CenterParent
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            dgvList.Location = New Point(8, 8)
            dgvList.Size = New Size(388, 360)
            dgvList.ReadOnly = True
            dgvList.AllowUserToAddRows = False
            dgvList.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            dgvList.MultiSelect = False
            btnOK.Text = "選択"
            btnOK.Location = New Point(220, 380)
            btnCancel.Text = "キャンセル"
            btnCancel.Location = New Point(310, 380)
            btnCancel.DialogResult = DialogResult.Cancel
            ' Enter therefore runs subSelect just like a click or a double-click.
            Me.AcceptButton = btnOK
            Me.CancelButton = btnCancel
            Me.Controls.AddRange(New Control() {dgvList, btnOK, btnCancel})
        End Sub

        Private Sub mfrmMASTER_GET_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
            ' Cleared on every load so closing without a choice reports nothing selected.
            mblnOutFlag = False
            Select Case mintInMaster
                Case 14 ''--- 担当者
                    Me.Text = "担当者検索"
                    ' The aliases become the column headers, and the code is the first column,
                    ' which subSelect reads as Cells(0).
                    dgvList.DataSource = clsCommDB.mclsCommDB.fncSelect(mcnnMate, "SELECT cd AS ""コード"", name AS ""名称"" FROM tantomf WHERE kaisya = @p0 ORDER BY cd", mintInKaisya)
            End Select
        End Sub

        Private Sub subSelect(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click, dgvList.CellDoubleClick
            ' An empty list has no current row, so the dialog stays open with nothing returned.
            If dgvList.CurrentRow Is Nothing Then Exit Sub
            mlngOutCD = CLng(dgvList.CurrentRow.Cells(0).Value)
            mblnOutFlag = True
            ' Setting DialogResult closes the modal dialog and ShowDialog returns OK.
            Me.DialogResult = DialogResult.OK
        End Sub

    End Class

End Namespace

Namespace frmPassWord

    ''' <summary>パスワード入力：入力された数字を mintPassWord に返す。</summary>
    Public Class mfrmPassWord
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Whole number taken from the text box; 0 when the text has no leading number.
        ''' </summary>
        Public mintPassWord As Integer

        Private txtPassWord As New TextBox
        Private WithEvents btnOK As New Button

        Public Sub New()
            Me.Text = "パスワード"
            Me.Size = New Size(260, 120)
            Me.StartPosition = FormStartPosition.CenterParent
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            txtPassWord.Location = New Point(12, 12)
            txtPassWord.Size = New Size(150, 24)
            txtPassWord.PasswordChar = "*"c
            btnOK.Text = "OK"
            btnOK.Location = New Point(170, 10)
            Me.AcceptButton = btnOK
            Me.Controls.AddRange(New Control() {txtPassWord, btnOK})
        End Sub

        Private Sub mfrmPassWord_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
            ' Cleared on every showing so a reused dialog does not keep the previous entry.
            txtPassWord.Text = ""
            mintPassWord = 0
            txtPassWord.Focus()
        End Sub

        Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
            ' Val reads only the leading number, so 12ab gives 12 and a text with no digits gives
            ' 0; CInt rounds halves to even, e.g. 2.5 gives 2, and throws OverflowException beyond
            ' the Integer range.
            mintPassWord = CInt(Val(txtPassWord.Text))
            Me.DialogResult = DialogResult.OK
        End Sub

    End Class

End Namespace
