Option Strict Off
Option Explicit On

Namespace cntHaedPanel

    ''' <summary>
    ''' 画面上部のヘッダー（タイトル、プログラムID、バージョン、店舗、端末、担当者）。
    ''' mcntHP_NAME(0..9) に値を入れて mcntHP_Disp で表示する。
    ''' </summary>
    Public Class cntHeadPanel
        Inherits System.Windows.Forms.UserControl

        '0:タイトル 1:プログラムID 2:バージョン 3,4:店舗 5,6:端末 7,8,9:担当者
        Public mcntHP_NAME(9) As String
        ''' <summary>
        ''' Same index as mcntHP_NAME; text is copied across only in mcntHP_Disp.
        ''' </summary>
        Private mlblNAME(9) As Label

        Public Sub New()
            ' Position and width per header index: index 3 sits at (560, 8) and index 5 directly
            ' below it at (560, 36).
            Dim intX() As Integer = {270, 4, 4, 560, 640, 560, 640, 720, 800, 870}
            Dim intY() As Integer = {8, 8, 32, 8, 8, 36, 36, 8, 8, 8}
            Dim intW() As Integer = {280, 200, 200, 80, 70, 80, 70, 80, 70, 140}
            Dim I As Integer
            Me.Size = New Size(1012, 96)
            For I = 0 To 9
                mlblNAME(I) = New Label
                mlblNAME(I).Location = New Point(intX(I), intY(I))
                mlblNAME(I).Size = New Size(intW(I), 24)
                mlblNAME(I).Font = New Font("MS UI Gothic", 12.0!)
                Me.Controls.Add(mlblNAME(I))
            Next
            ' Replaces the 12-point font set in the loop, so only the title is large, bold and
            ' centred.
            mlblNAME(0).Font = New Font("MS UI Gothic", 15.75!, FontStyle.Bold)
            mlblNAME(0).TextAlign = ContentAlignment.MiddleCenter
            mcntHP_Init()
        End Sub

        Public Sub mcntHP_Init()
            Dim I As Integer
            For I = 0 To 9
                mcntHP_NAME(I) = ""
            Next
            ' Shows the cleared values so no stale text remains on the labels.
            mcntHP_Disp()
        End Sub

        Public Sub mcntHP_Disp()
            Dim I As Integer
            For I = 0 To 9
                mlblNAME(I).Text = mcntHP_NAME(I)
            Next
            ' Refresh repaints at once instead of waiting for the next paint.
            Me.Refresh()
        End Sub

    End Class

End Namespace
