Option Strict Off
Option Explicit On

Namespace cls4Out5In

    ''' <summary>
    ''' 端数処理：mdecInData を mintInType の方法で小数 mintInKETA 桁に丸めて mdecOutData に返す。
    ''' mintInType 0:四捨五入 1:切捨て 2:切上げ（負の数は絶対値で丸める）
    ''' </summary>
    Public Class mcls4Out5In
        Public mdecInData As Decimal
        Public mintInType As Integer
        Public mintInKETA As Integer
        Public mdecOutData As Decimal

        Public Sub sub4Out5In()
            ' Uses the shared fncRound, so the three inputs must be set before this call, and only
            ' mdecOutData changes.
            mdecOutData = fncRound(mdecInData, mintInType, mintInKETA)
        End Sub

        ''' <summary>
        ''' For 12.345 with two digits, type 1 gives 12.34, type 2 gives 12.35 and any other type
        ''' gives 12.35. For -12.341, type 2 gives -12.35, because the absolute value is raised and
        ''' then the sign is put back. In the default case intKeta must be 0 to 28 for Math.Round.
        ''' </summary>
        Public Shared Function fncRound(ByVal decData As Decimal, ByVal intType As Integer, ByVal intKeta As Integer) As Decimal
            Dim decScale As Decimal = CDec(10 ^ intKeta)
            Select Case intType
                Case 1
                    Return Math.Truncate(decData * decScale) / decScale
                Case 2
                    Return Math.Sign(decData) * Math.Ceiling(Math.Abs(decData) * decScale) / decScale
                Case Else
                    Return Math.Round(decData, intKeta, MidpointRounding.AwayFromZero)
            End Select
        End Function
    End Class

End Namespace

Namespace cls共通TAX

    ''' <summary>
    ''' 消費税計算：subTAXIN は税抜 mdecTAXOutData から税込 mdecTAXInData を、subTAXOut はその逆を、
    ''' 税率 mintTAX %、端数 mintInType、小数 mintInKeta 桁で求める。
    ''' </summary>
    Public Class mcls共通TAX
        Public mdecTAXOutData As Decimal
        Public mdecTAXInData As Decimal
        Public mintTAX As Integer
        Public mintInType As Integer
        Public mintInKeta As Integer

        Public Sub subTAXIN()
            ' At mintTAX 10, 1000 becomes 1000 * 110 / 100 = 1100 before rounding.
            mdecTAXInData = cls4Out5In.mcls4Out5In.fncRound(mdecTAXOutData * (100 + mintTAX) / 100, mintInType, mintInKeta)
        End Sub

        Public Sub subTAXOut()
            ' At mintTAX 10, 1100 gives back 1000. Type 1 with 0 digits turns 1099 into 999.09,
            ' cut to 999, so a round trip need not return the starting value.
            mdecTAXOutData = cls4Out5In.mcls4Out5In.fncRound(mdecTAXInData * 100 / (100 + mintTAX), mintInType, mintInKeta)
        End Sub
    End Class

End Namespace

Namespace cls共通Budumi

    ''' <summary>
    ''' 歩積み計算：subBUDUMIIN は mdecBUDUMIOutData に mdecBUDUMIP % の手数料を足して mdecBUDUMIInData を、
    ''' subBUDUMIOut はその逆を、端数 mintInType、小数 mintInKeta 桁で求める。
    ''' </summary>
    Public Class mcls共通Budumi
        Public mdecBUDUMIOutData As Decimal
        Public mdecBUDUMIInData As Decimal
        ''' <summary>
        ''' A Decimal percent, so fractions work: 2.5 turns 1000 into 1025 in subBUDUMIIN.
        ''' </summary>
        Public mdecBUDUMIP As Decimal
        Public mintInType As Integer
        Public mintInKeta As Integer

        Public Sub subBUDUMIIN()
            mdecBUDUMIInData = cls4Out5In.mcls4Out5In.fncRound(mdecBUDUMIOutData * (100 + mdecBUDUMIP) / 100, mintInType, mintInKeta)
        End Sub

        Public Sub subBUDUMIOut()
            mdecBUDUMIOutData = cls4Out5In.mcls4Out5In.fncRound(mdecBUDUMIInData * 100 / (100 + mdecBUDUMIP), mintInType, mintInKeta)
        End Sub
    End Class

End Namespace

Namespace clsJAN

    ''' <summary>JAN（EAN-13 / EAN-8）のチェックデジット検査：mlngInJAN の最下位桁がモジュラス10（ウェイト3・1）に合うか。</summary>
    Public Class mclsJAN
        Public mlngInJAN As Long

        Public Function fncＪＡＮ_Chk() As Boolean
            Dim strJAN As String = CStr(mlngInJAN)
            Dim intSum As Integer = 0
            Dim I As Integer
            ' Weights count from the digit left of the check digit (3, then 1, alternating).
            ' Leading zeros dropped by CStr therefore add nothing, and EAN-8 and EAN-13 share this
            ' loop.
            For I = strJAN.Length - 2 To 0 Step -1
                intSum = intSum + CInt(strJAN.Substring(I, 1)) * If((strJAN.Length - 2 - I) Mod 2 = 0, 3, 1)
            Next
            ' For 12345670: 7*3 + 6 + 5*3 + 4 + 3*3 + 2 + 1*3 = 60, and (10 - 0) Mod 10 = 0
            ' matches the last digit 0, so the result is True.
            Return (10 - intSum Mod 10) Mod 10 = CInt(strJAN.Substring(strJAN.Length - 1))
        End Function
    End Class

End Namespace
