Option Strict Off
Option Explicit On

''' <summary>商品マスター（店舗別。店舗 0 は全店共通の商品）。</summary>
Public Class ProductRecord
    Inherits clsMASTER.mclsMASTER

    ''' <summary>
    ''' One product row for fnc商品_get: the caller sets mintKAISYA, mintTENPO and mlngCD as the key
    ''' before the read, and the read fills the other members from the syohnmf columns of the same
    ''' names.
    ''' </summary>
    Public Structure udtSYOHN
        Dim mintKAISYA As Integer
        Dim mintTENPO As Integer
        Dim mlngCD As Long
        Dim mintSIIRE As Integer
        Dim mlngTANTO As Long
        Dim mintMAKER As Integer
        Dim mintBUMON As Integer
        Dim mintITAK As Integer
        Dim mstrHINBAN As String
        Dim mintCOLONO As Integer
        Dim mintSIZENO As Integer
        Dim mintKISETU As Integer
        Dim mstrCOLOR As String
        Dim mstrSSIZE As String
        Dim mintSIRTAX As Integer
        Dim mdecBUDUMI_P As Decimal
        Dim mdecBUDUMI_KIN As Decimal
        Dim mdecDKIN As Decimal
        Dim mdecDKINS As Decimal
        Dim mdecUKIN As Decimal
        Dim mdecUKINS As Decimal
        Dim mdecSDKIN As Decimal
        Dim mdecSDKINS As Decimal
    End Structure

    ''' <summary>
    ''' A one-element array; every method in this class reads or writes element 0 only.
    ''' </summary>
    Public mudtSYOHN(0) As udtSYOHN
    Public mbln有効(80) As Boolean
    '店舗別の商品があるか 0:無（店舗 0 のみ） 1:有
    Public mintSyohnTenpoLock As Integer
    Public mintTenpo As Integer
    Public mlngCd As Long

    ''' <summary>商品 mlngCd があるか（店舗別の商品がある会社は mintTenpo の商品も見る）。</summary>
    Public Function fncSyohn_Check() As Boolean
        ' When the company keeps store-specific products (lock 1), the search also accepts rows of
        ' mintTenpo. Otherwise the list becomes IN (0, 0), so only shared store-0 products match.
        ' Example: lock 1 and mintTenpo 5 give tenpo IN (0, 5).
        Dim intTenpo As Integer = If(mintSyohnTenpoLock = 1, mintTenpo, 0)
        ' The company comes from the inherited mintKAISYA, not from mudtSYOHN(0). Any returned row
        ' counts as found, so two matches (store 0 and store 5) still give True.
        Return fncRow("SELECT 1 FROM syohnmf WHERE kaisya = @p0 AND cd = @p1 AND tenpo IN (0, @p2)", mintKAISYA, mlngCd, intTenpo) IsNot Nothing
    End Function

    Public Sub sub商品_Clear_All()
        ' This resets the key members too, and strings become Nothing, so the key must be set
        ' again before the next fnc商品_get.
        mudtSYOHN(0) = New udtSYOHN
    End Sub

    ''' <summary>mudtSYOHN(0) のキー（会社、店舗、コード）で商品を読む。</summary>
    Public Function fnc商品_get() As Boolean
        With mudtSYOHN(0)
            ' Here tenpo must match exactly, unlike fncSyohn_Check, so a shared product is found
            ' only when mintTENPO is 0.
            Dim drwData As DataRow = fncRow("SELECT * FROM syohnmf WHERE kaisya = @p0 AND tenpo = @p1 AND cd = @p2", .mintKAISYA, .mintTENPO, .mlngCD)
            ' When no row matches, the structure keeps whatever values it held before the call.
            If drwData Is Nothing Then Return False
            .mintSIIRE = CInt(drwData("siire"))
            .mlngTANTO = CLng(drwData("tanto"))
            .mintMAKER = CInt(drwData("maker"))
            .mintBUMON = CInt(drwData("bumon"))
            .mintITAK = CInt(drwData("itak"))
            .mstrHINBAN = CStr(drwData("hinban"))
            .mintCOLONO = CInt(drwData("colono"))
            .mintSIZENO = CInt(drwData("sizeno"))
            .mintKISETU = CInt(drwData("kisetu"))
            .mstrCOLOR = CStr(drwData("color"))
            .mstrSSIZE = CStr(drwData("ssize"))
            .mintSIRTAX = CInt(drwData("sirtax"))
            .mdecBUDUMI_P = CDec(drwData("budumi_p"))
            .mdecBUDUMI_KIN = CDec(drwData("budumi_kin"))
            .mdecDKIN = CDec(drwData("dkin"))
            .mdecDKINS = CDec(drwData("dkins"))
            .mdecUKIN = CDec(drwData("ukin"))
            .mdecUKINS = CDec(drwData("ukins"))
            .mdecSDKIN = CDec(drwData("sdkin"))
            .mdecSDKINS = CDec(drwData("sdkins"))
        End With
        Return True
    End Function

End Class
