Option Strict Off
Option Explicit On

''' <summary>
''' Tests the F10 read and its price arithmetic. ReadTests checks error marks, counts and the date
''' window. PriceTests reads a line or two under an edited definition and returns the shared
''' gudtSITZM entries, indexed from 1. CalculatorTests calls the rounding and JAN check-digit
''' classes directly. The entries are still read after F1 closes the form.
''' </summary>
Public Class ReadTests
    ' Columns of the program's default definition: 1 store, 2 date, 4 slip, 5 line, 6 kind, 7 JAN,
    ' 9 department, 10 quantity, 11 price, 12 cost, 13 cost total, 14 staff, 15 tax, 16 discount, 17 shipping.
    Public Const Header As String = "store,date,-,slip,line,kind,jan,-,dept,qty,price,cost,total,staff,tax,discount,shipping" & vbLf

    ''' <summary>The default definition with the raw-cost (SD) and fee rows not taken from the file.</summary>
    Public Shared Function NoRawCost(ByVal def As CsvImportForm.XmlData) As CsvImportForm.XmlData
        ' Every row here has 0000 in its third field, the flag that other tests set to 0001 to
        ' take a row from the file.
        def.Xmlパーセント歩積み = "Dummy,％歩積み,0000,000,0000,0000,0000,0005,0,"
        def.Xml金額歩積み = "Dummy,金額歩積み,0000,000,0000,0000,0000,0004,0,"
        def.Xml素原価 = "Dummy,素原価税抜,0000,000,0000,0000,0000,0010,0,"
        def.Xml素原価S = "Dummy,素原価税込,0000,000,0000,0000,0000,0010,0,"
        def.Xml素原価N = "Dummy,素原価入力,0000,000,0000,0000,0000,0010,0,"
        Return def
    End Function

    <Fact>
    Public Sub ReadChecksPricesAndCountsEveryLine()
        ResetData()
        Prepare(Header &
                "1,20261210,,5001,1,1,4901234567894,,1,3,150,100,300,1,0,0,0" & vbLf &
                "1,20261210,,5001,2,1,4901234567894,,99,1,150,100,100,1,0,0,0" & vbLf &
                "1,20261340,,5001,3,1,4901234567894,,1,1,150,100,100,1,0,0,0" & vbLf, AddressOf NoRawCost)
        Dim form = Start()
        Press(form, 10)
        Assert.Equal("3", form.lblRead_Co.Text)
        Assert.Equal(New String() {"1", "1", "1"}, {form.OkCountLabel.Text, form.lblOKNG_Co.Text, form.NgCountLabel.Text})
        ' Error mark 1 goes with the department failure and 9 with the date line, which the NG
        ' file and error report call 未処理エラー.
        Assert.Equal(1, gudtSITZM(2).mintERR)
        Assert.Equal(9, gudtSITZM(3).mintERR)
        With gudtSITZM(1)
            ' Cost 100 at 10 % is 110, and quantity 3 gives 300 and 330; the N values follow the
            ' input without tax.
            Assert.Equal(New Decimal() {100, 110, 100, 300, 330, 300}, {.mdecDKIN, .mdecDKINS, .mdecDKINN, .mdecDKEI, .mdecDKEIS, .mdecDKEIN})
            Assert.Equal(New Decimal() {150, 165, 450, 495}, {.mdecUKIN, .mdecUKINS, .mdecUKEI, .mdecUKEIS})
            Assert.Equal(New Decimal() {100, 110, 300}, {.mdecSDKIN, .mdecSDKINS, .mdecSDKEI})
        End With
        ' F12 is enabled after this read, while KindLineOfAnotherKindStopsTheRead shows it stays
        ' off when the read stops.
        Assert.True(form.CntFP.mcntFPintF_FUNC(12))
        Press(form, 1)
    End Sub

    <Fact>
    Public Sub FieldChecksMarkTheLineWithTheFieldAndTheCheck()
        ResetData()
        Prepare(Header &
                "1,20261210,,5001,1,1,4901234567894,,1,abc,150,100,300,1,0,0,0" & vbLf &
                "1,20261210,,5001,2,1,4901234567894,,1,0,150,100,0,1,0,0,0" & vbLf &
                "1,20261210,,123456789,3,1,4901234567894,,1,1,150,100,100,1,0,0,0" & vbLf &
                "1,20261210,,5001,4,1,4901234567890,,1,1,150,100,100,1,0,0,0" & vbLf &
                "1,20261210,,5001,5" & vbLf)
        Dim form = Start()
        Press(form, 10)
        ' Each line fails one check: a non-numeric quantity (N), a zero quantity (Z), a slip
        ' number too long (B), a JAN with a wrong check digit, and a line of five fields, marked 9
        ' with 全体長.
        Assert.Equal(New String() {"1:,数量(N)", "1:,数量(Z)", "1:,伝票番号(B)", "1:,商品(4901234567890)", "9:,全体長(5)"},
                     Enumerable.Range(1, 5).Select(Function(i) gudtSITZM(i).mintERR & ":" & gudtSITZM(i).mstrErr).ToArray())
        Press(form, 1)
    End Sub

    <Fact>
    Public Sub LockDateWindowIsTheMonthAfterTheLockDate()
        ResetData()
        Sql("INSERT INTO snamemf VALUES (1, 999, 179, '', 0, 0)")
        Prepare(Header & "1,20261130,,5001,1,1,4901234567894,,1,3,150,100,300,1,0,0,0" & vbLf)
        Dim form = Start()
        ' With lock date 2026-11-30 in systmmf, only dates in December 2026 pass; the lock date
        ' itself and 2027-01-01 fail.
        Assert.Equal(New Boolean() {False, True, True, False},
                     {"1,20261130", "1,20261201", "1,20261231", "1,20270101"}.Select(Function(l) CBool(Invoke(form, "FncDate_check", l))).ToArray())
        Dim answers = Answer(Sub(f) f.Close())
        Press(form, 10)
        answers.Stop()
        ' Reading the 2026-11-30 line brings up a modal message, which the timer closes. The log
        ' names the window's end, and no line counts as good.
        Assert.Contains(File.ReadAllLines(Path.Combine(Work, "LOG", "H0391MH.log")), Function(l) l.Contains("～ 2026/12/31 以外のデータ"))
        Assert.Equal("", form.OkCountLabel.Text)
        Press(form, 1)
    End Sub

    <Fact>
    Public Sub KindLineOfAnotherKindStopsTheRead()
        ResetData()
        ' The file's first line 売上データ does not match 仕入データ, which the edited 種別 row expects. The
        ' read therefore stops after one message, leaves gudtSITZM with no entry above index 0 and
        ' keeps F12 off.
        Prepare("売上データ" & vbLf & Header & "1,20261210,,5001,1,1,4901234567894,,1,3,150,100,300,1,0,0,0" & vbLf,
                Function(d)
                    d.Xml種別 = "Dummy,仕入データ,0001,000,00000,000,0000,0000,0,"
                    Return d
                End Function)
        Dim seen As Integer
        Dim answers = Answer(Sub(f)
                                 seen += 1
                                 f.Close()
                             End Sub)
        Dim form = Start()
        Press(form, 10)
        answers.Stop()
        Assert.Equal(1, seen)
        Assert.Equal(0, UBound(gudtSITZM))
        Assert.False(form.CntFP.mcntFPintF_FUNC(12))
        Press(form, 1)
    End Sub
End Class

Public Class PriceTests
    Private Shared Function ReadLines(ByVal csv As String, ByVal edit As Func(Of CsvImportForm.XmlData, CsvImportForm.XmlData)) As udtSITZM_Read()
        Prepare(ReadTests.Header & csv, Function(d) edit(ReadTests.NoRawCost(d)))
        Dim form = Start()
        Press(form, 10)
        Press(form, 1)
        ' gudtSITZM still holds the read lines after F1 closes the form, so it is returned after
        ' that press.
        Return gudtSITZM
    End Function

    <Fact>
    Public Sub SupplierWithTaxIncludedPricesTakesTheInputPriceWithTax()
        ResetData()
        Dim lines = ReadLines("1,20261210,10,5001,1,1,4901234567894,,1,3,150,100,300,1,0,0,0" & vbLf &
                              "1,20261210,20,5002,1,1,4901234567894,,1,3,150,100,300,1,0,0,0" & vbLf,
                              Function(d)
                                  d.Xml仕入先 = "Dummy,仕入先,0001,003,00001,001,0001,0006,1,"
                                  Return d
                              End Function)
        Assert.Equal(New Decimal() {0, 100, 110, 100, 11}, {lines(1).mintSOUGAKU, lines(1).mdecDKIN, lines(1).mdecDKINS, lines(1).mdecDKINN, lines(1).mintTYOUAI})
        ' For supplier 20 only DKINN takes the taxed 110. mintTYOUAI and mintSOUGAKU copy the
        ' supplier master's values: 11 and 0 for supplier 10, 21 and 1 for supplier 20.
        Assert.Equal(New Decimal() {1, 100, 110, 110, 21}, {lines(2).mintSOUGAKU, lines(2).mdecDKIN, lines(2).mdecDKINS, lines(2).mdecDKINN, lines(2).mintTYOUAI})
    End Sub

    <Fact>
    Public Sub CostPriceComesFromTheTotalWhenOnlyTheTotalIsRead()
        ResetData()
        Dim lines = ReadLines("1,20261210,,5001,1,1,4901234567894,,1,3,150,999,300,1,0,0,0" & vbLf,
                              Function(d)
                                  ' The cost price row is off and the cost total row is on at
                                  ' column 13. The 999 in column 12 is therefore ignored, and 300
                                  ' over quantity 3 gives cost 100.
                                  d.Xml原価 = "Dummy,原価税抜,0000,012,00000,001,0000,0010,0,"
                                  d.Xml原価合計 = "Dummy,原価合計税抜,0001,013,00000,001,0000,0009,0,"
                                  Return d
                              End Function)
        Assert.Equal(New Decimal() {100, 110, 300, 330}, {lines(1).mdecDKIN, lines(1).mdecDKINS, lines(1).mdecDKEI, lines(1).mdecDKEIS})
    End Sub

    <Fact>
    Public Sub RawCostPriceSetsTheCostPriceWithTheProductsFees()
        ResetData()
        Sql("UPDATE syohnmf SET budumi_p = 5, budumi_kin = 3")
        Dim lines = ReadLines("1,20261210,,5001,1,1,4901234567894,100,1,3,150,100,300,1,0,0,0" & vbLf &
                              "1,20261210,,5001,2,1,4901234567894,100,1,3,150,100,300,1,0,0,0" & vbLf,
                              Function(d)
                                  d.Xml素原価 = "Dummy,素原価税抜,0001,008,0000,0001,0000,0010,0,"
                                  Return d
                              End Function)
        ' Raw cost 100 from column 8 plus the fees 5 and 3 gives cost 108, which is 118.8 with 10
        ' % tax. The raw cost with tax is 110, and 15 is 5 times quantity 3.
        Assert.Equal(New Decimal() {108, 118.8D, 110, 5, 15}, {lines(1).mdecDKIN, lines(1).mdecDKINS, lines(1).mdecSDKINS, lines(1).mdecBUDUMI_PKIN, lines(1).mdecBUDUMI_PKEI})
        ' Every line takes the fees from the product, and the definition keeps its flags.
        Assert.Equal(New Decimal() {108, 5, 3, 0, 0}, {lines(2).mdecDKIN, lines(2).mdecBUDUMI_PKIN, lines(2).mdecBUDUMI_KIN, gudt項目Data(62).intFlag, gudt項目Data(63).intFlag})
    End Sub

    <Fact>
    Public Sub SellingTotalIsRoundedByTheSecondRoundingValueFromThePriceWithTax()
        ResetData()
        ' This is the snamemf row the test name calls the second rounding value. The supplier 20
        ' line reads the selling price with tax, 100, from column 11.
        Sql("INSERT INTO snamemf VALUES (1, 999, 302, '', 0, 1)")
        Dim lines = ReadLines("1,20261210,20,5001,1,1,4901234567894,,1,3,100,100,300,1,0,0,0" & vbLf,
                              Function(d)
                                  d.Xml仕入先 = "Dummy,仕入先,0001,003,00001,001,0001,0006,1,"
                                  d.Xml売価 = "Dummy,売価税抜,0000,000,00000,001,0000,0010,0,"
                                  d.Xml売価S = "Dummy,売価税込,0001,011,00000,001,0000,0010,0,"
                                  Return d
                              End Function)
        ' 100 with 10 % tax is 90.91 without it; three of them, 272.73, are cut to 272.
        Assert.Equal(New Decimal() {90.91D, 100, 272}, {lines(1).mdecUKIN, lines(1).mdecUKINN, lines(1).mdecUKEI})
    End Sub

    <Fact>
    Public Sub TaxRateChangesOnTheChangeDateBothWays()
        ResetData()
        Prepare(Nothing)
        Dim form = Start()
        ' Tax number 1 moves from 8 % to 10 % on 2026-10-01. So 1000 taxed the day before is 1080
        ' and on the day is 1100, while 1100 given with False comes back as 1000.
        Assert.Equal(New Decimal() {1080, 1100, 1000},
                     {Invoke(form, "FncTaxSyori", 20260930, 1, 1, 0, True, 1000D), Invoke(form, "FncTaxSyori", 20261001, 1, 1, 0, True, 1000D),
                      Invoke(form, "FncTaxSyori", 20261001, 1, 1, 0, False, 1100D)})
        Press(form, 1)
    End Sub
End Class

Public Class CalculatorTests
    <Theory>
    <InlineData(0, 1.235, 1.24)>
    <InlineData(0, -1.235, -1.24)>
    <InlineData(1, 1.239, 1.23)>
    <InlineData(2, 1.231, 1.24)>
    Public Sub RoundingByTypeToTwoPlaces(ByVal type As Integer, ByVal value As Double, ByVal expected As Double)
        ' Type 0 rounds half away from zero (1.235 to 1.24, -1.235 to -1.24), type 1 cuts (1.239
        ' to 1.23) and type 2 rounds up (1.231 to 1.24), all to mintInKETA 2 places.
        Dim calc As New cls4Out5In.mcls4Out5In With {.mdecInData = CDec(value), .mintInType = type, .mintInKETA = 2}
        calc.sub4Out5In()
        Assert.Equal(CDec(expected), calc.mdecOutData)
    End Sub

    <Theory>
    <InlineData(4901234567894L, True)>
    <InlineData(4901234567890L, False)>
    Public Sub JanCheckDigit(ByVal jan As Long, ByVal valid As Boolean)
        ' 4901234567894 has a matching check digit; 4901234567890, the bad JAN of the field check
        ' test, does not.
        Assert.Equal(valid, New clsJAN.mclsJAN With {.mlngInJAN = jan}.fncＪＡＮ_Chk())
    End Sub
End Class
