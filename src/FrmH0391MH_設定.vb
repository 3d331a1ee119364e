Option Strict Off
Option Explicit On

''' <summary>設定（Shift+F5）：実行（F12）の対象店舗を gFrm店舗選択 でチェックする。</summary>
Public Class FrmH0391MH_設定
    Inherits System.Windows.Forms.Form

    Private btnClose As New Button

    Public Sub New()
        Me.Text = "設定"
        Me.ClientSize = New Size(376, 376)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        btnClose.Text = "閉じる"
        btnClose.Location = New Point(288, 340)
        ' Closes the dialog with OK when it is shown modally.
        btnClose.DialogResult = DialogResult.OK
        Me.AcceptButton = btnClose
        Me.Controls.Add(btnClose)
    End Sub

    Private Sub FrmH0391MH_設定_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' gFrm店舗選択 is one shared instance from Globals, moved into this dialog on each load, so
        ' its checks persist between openings.
        gFrm店舗選択.Location = New Point(8, 8)
        Me.Controls.Add(gFrm店舗選択)
    End Sub

    Private Sub FrmH0391MH_設定_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' Detaching it before the form is disposed keeps the shared control from being disposed
        ' with this dialog.
        Me.Controls.Remove(gFrm店舗選択)
    End Sub

End Class
