Option Strict Off
Option Explicit On

Namespace cntFkeyPanel

    ''' <summary>
    ''' 画面下部のファンクションキー（1頁:F1～F12、2頁:Shift+F1～F12 = キー13～24）、メッセージ、進捗バー。
    ''' 使用可のキーが押されたとき、またはボタンがクリックされたとき cntFkey_Down を起こす。
    ''' </summary>
    Public Class cntFkeyPanel
        Inherits System.Windows.Forms.UserControl

        ''' <summary>
        ''' Indexes 1 to 12 are F1 to F12 and 13 to 24 the Shift page; index 0 is cleared but never
        ''' shown, and edits reach the buttons only on the next cntsubFP_Disp(1) or (2).
        ''' </summary>
        Public mcntFPintF_FUNC(24) As Boolean
        Public mcntFPstrL_NAME(24) As String
        Public mcntFPstrB_NAME(24) As String
        Public mcntFPcolBColor(24) As Color
        Public mcntFPcolFColor(24) As Color
        Public mcntFPstrMsg As String
        ''' <summary>
        ''' Element 0 is the bar maximum and element 1 the value; both take effect only through
        ''' cntsubFP_Disp(6).
        ''' </summary>
        Public mcntFPintPbar(1) As Integer

        Public Event cntFkey_Down(ByVal e As Integer)
        ''' <summary>
        ''' Carries the key number of the hovered button on the page shown, e.g. button 3 on page 2
        ''' gives 15.
        ''' </summary>
        Public Event cntFkey_Mouse(ByVal e As Boolean, ByVal intI As Integer)

        ''' <summary>
        ''' Index 0 stays Nothing; each Tag holds the position 1 to 12, not the key number.
        ''' </summary>
        Private mbtnKEY(12) As Button
        Private mlblMsg As New Label
        Private mpbrBar As New ProgressBar
        Private mintPage As Integer = 1

        Public Sub New()
            Dim I As Integer
            Me.Size = New Size(1012, 100)
            For I = 1 To 12
                mbtnKEY(I) = New Button
                ' Button 12 starts at 4 + 11 × 84 = 928 and ends at 1008, inside the 1012 width.
                mbtnKEY(I).Location = New Point(4 + (I - 1) * 84, 2)
                mbtnKEY(I).Size = New Size(80, 54)
                mbtnKEY(I).Tag = I
                mbtnKEY(I).TabStop = False
                AddHandler mbtnKEY(I).Click, AddressOf subButton_Click
                AddHandler mbtnKEY(I).MouseEnter, AddressOf subButton_MouseEnter
                AddHandler mbtnKEY(I).MouseLeave, AddressOf subButton_MouseLeave
                Me.Controls.Add(mbtnKEY(I))
            Next
            mlblMsg.Location = New Point(4, 58)
            mlblMsg.Size = New Size(1004, 20)
            mlblMsg.ForeColor = Color.Red
            mpbrBar.Location = New Point(4, 80)
            mpbrBar.Size = New Size(1004, 16)
            Me.Controls.Add(mlblMsg)
            Me.Controls.Add(mpbrBar)
            mcntFP_Init()
        End Sub

        Public Sub mcntFP_Init()
            Dim I As Integer
            For I = 0 To 24
                mcntFPintF_FUNC(I) = False
                mcntFPstrL_NAME(I) = ""
                mcntFPstrB_NAME(I) = ""
                mcntFPcolBColor(I) = SystemColors.Control
                mcntFPcolFColor(I) = SystemColors.ControlText
            Next
            mcntFPstrMsg = ""
            mcntFPintPbar(0) = 0
            mcntFPintPbar(1) = 0
            ' Redraws only the buttons; the message and bar keep their old display until
            ' cntsubFP_Disp(5) and (6) are called.
            cntsubFP_Disp(1)
        End Sub

        ''' <summary>1:1頁 2:Shift頁 5:メッセージ 6:進捗バー</summary>
        Public Sub cntsubFP_Disp(ByVal intMode As Integer)
            Dim I As Integer
            Select Case intMode
                Case 1, 2
                    mintPage = intMode
                    For I = 1 To 12
                        ' Button 3 on page 2 shows key 3 + 12 = 15.
                        Dim intKey As Integer = I + (mintPage - 1) * 12
                        mbtnKEY(I).Text = mcntFPstrL_NAME(intKey) & vbCrLf & mcntFPstrB_NAME(intKey)
                        mbtnKEY(I).BackColor = mcntFPcolBColor(intKey)
                        mbtnKEY(I).ForeColor = mcntFPcolFColor(intKey)
                        mbtnKEY(I).Enabled = mcntFPintF_FUNC(intKey)
                    Next
                Case 5
                    mlblMsg.Text = mcntFPstrMsg
                Case 6
                    ' Maximum is set first so the value clamps to it: inputs 50 and 80 give 50 of
                    ' 50, and negatives become 0.
                    mpbrBar.Maximum = Math.Max(mcntFPintPbar(0), 0)
                    mpbrBar.Value = Math.Min(Math.Max(mcntFPintPbar(1), 0), mpbrBar.Maximum)
            End Select
        End Sub

        ''' <summary>キーボードの F1～F12（Shift頁表示中は 13～24）を使用可のときだけ通知する。</summary>
        Public Sub cntFkey_Down_Chk(ByVal intKey As Integer)
            ' Only keys 1 to 12 shift: F5 on page 2 becomes 17, and 13 to 24 pass unchanged on
            ' either page.
            If mintPage = 2 And intKey <= 12 Then
                intKey = intKey + 12
            End If
            ' Out-of-range numbers such as 0 or 25 raise nothing.
            If intKey >= 1 And intKey <= 24 Then
                If mcntFPintF_FUNC(intKey) Then
                    RaiseEvent cntFkey_Down(intKey)
                End If
            End If
        End Sub

        Public Sub cntsubFP_Focus(ByVal intKey As Integer)
            ' Maps a key to its button without changing page: keys 3 and 15 both focus button 3.
            mbtnKEY((intKey - 1) Mod 12 + 1).Focus()
        End Sub

        Private Sub subButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            ' Tag gives the position; cntFkey_Down_Chk adds 12 on page 2, so a click acts like the
            ' key press.
            cntFkey_Down_Chk(CInt(CType(sender, Button).Tag))
        End Sub

        Private Sub subButton_MouseEnter(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent cntFkey_Mouse(True, CInt(CType(sender, Button).Tag) + (mintPage - 1) * 12)
        End Sub

        Private Sub subButton_MouseLeave(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent cntFkey_Mouse(False, CInt(CType(sender, Button).Tag) + (mintPage - 1) * 12)
        End Sub

    End Class

End Namespace
