' Fills in the price fields of one gudtSITZM row that the import left blank, checks and opens the
' read, OK and NG files before an import, records each (SIIRE, DENP, GYO) key so repeated lines
' can be detected, and loads the screen definition XML. Field flags come from gudt項目Data, and
' gobjSiire.mudtSIIRE(0).mintSOUGAKU picks which variant each derived price takes, so both must be
' set before subDKINUKIN_SYORI runs. FncFile_Check leaves Fs_READ, Fs_OK and Fs_NG open with their
' lock flags set, and nothing here closes them. Rounding goes through the shared gobj4Out5In
' object by way of Fnc4Out5in.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.Text

Partial Public Class CsvImportForm
    Inherits System.Windows.Forms.Form

    '==========================================================================================
    '部品定義
    '==========================================================================================


    Private Sub subDKINUKIN_SYORI(ByVal intline As Integer)
        ' For row intline, each of the DKIN, SDKIN and UKIN groups (a base, S and N unit price,
        ' each with a KEI total) is completed in a fixed order from the members whose flag is 1.
        ' Members still unknown at the end take the product values held in these nine locals.
        ' Missing totals are then computed as unit price times .mdecKOSU.
        Dim mdec仮単価１ As Decimal
        Dim mdec仮単価２ As Decimal
        Dim mdec仮単価３ As Decimal
        Dim mdec仮単価４ As Decimal
        Dim mdec仮単価５ As Decimal
        Dim mdec仮単価６ As Decimal
        Dim mdec仮単価７ As Decimal
        Dim mdec仮単価８ As Decimal
        Dim mdec仮単価９ As Decimal

        ' These are local copies of gudt項目Data(n).intFlag, where 1 marks a field as already
        ' holding a value. Each derivation below sets the matching local flag to 1, so later steps
        ' use the derived value as a source, while gudt項目Data itself is left unchanged.
        Dim mintDKINFLG As Integer
        Dim mintDKINSFLG As Integer
        Dim mintDKINNFLG As Integer
        Dim mintUKINFLG As Integer
        Dim mintUKINSFLG As Integer
        Dim mintUKINNFLG As Integer

        Dim mintDKEIFLG As Integer
        Dim mintDKEISFLG As Integer
        Dim mintDKEINFLG As Integer
        Dim mintUKEIFLG As Integer
        Dim mintUKEISFLG As Integer
        Dim mintUKEINFLG As Integer

        Dim mintBUDUMI_PKINFLG As Integer
        Dim mintBUDUMIKEIFLG As Integer

        Dim mintSDKINFLG As Integer
        Dim mintSDKINSFLG As Integer
        Dim mintSDKINNFLG As Integer

        Dim mintSDKEIFLG As Integer
        Dim mintSDKEISFLG As Integer
        Dim mintSDKEINFLG As Integer

        mintDKINFLG = gudt項目Data(21).intFlag
        mintDKINSFLG = gudt項目Data(22).intFlag
        mintDKINNFLG = gudt項目Data(23).intFlag
        mintUKINFLG = gudt項目Data(24).intFlag
        mintUKINSFLG = gudt項目Data(25).intFlag
        mintUKINNFLG = gudt項目Data(26).intFlag

        mintDKEIFLG = gudt項目Data(27).intFlag
        mintDKEISFLG = gudt項目Data(28).intFlag
        mintDKEINFLG = gudt項目Data(29).intFlag
        mintUKEIFLG = gudt項目Data(30).intFlag
        mintUKEISFLG = gudt項目Data(31).intFlag
        mintUKEINFLG = gudt項目Data(32).intFlag

        mintBUDUMI_PKINFLG = gudt項目Data(62).intFlag
        mintBUDUMIKEIFLG = gudt項目Data(63).intFlag

        mintSDKINFLG = gudt項目Data(64).intFlag
        mintSDKINSFLG = gudt項目Data(65).intFlag
        mintSDKINNFLG = gudt項目Data(66).intFlag

        mintSDKEIFLG = gudt項目Data(67).intFlag
        mintSDKEISFLG = gudt項目Data(68).intFlag
        mintSDKEINFLG = gudt項目Data(69).intFlag

        ' The fallbacks come from the first product record. Fallbacks 3, 6 and 9 take the S
        ' variant when mintSOUGAKU is 1 and the base variant otherwise.
        With gobjSyohn.mudtSYOHN(0)
            If gobjSiire.mudtSIIRE(0).mintSOUGAKU = 1 Then
                mdec仮単価１ = .mdecDKIN
                mdec仮単価２ = .mdecDKINS
                mdec仮単価３ = .mdecDKINS
                mdec仮単価４ = .mdecUKIN
                mdec仮単価５ = .mdecUKINS
                mdec仮単価６ = .mdecUKINS

                mdec仮単価７ = .mdecSDKIN
                mdec仮単価８ = .mdecSDKINS
                mdec仮単価９ = .mdecSDKINS
            Else
                mdec仮単価１ = .mdecDKIN
                mdec仮単価２ = .mdecDKINS
                mdec仮単価３ = .mdecDKIN
                mdec仮単価４ = .mdecUKIN
                mdec仮単価５ = .mdecUKINS
                mdec仮単価６ = .mdecUKIN
                mdec仮単価７ = .mdecSDKIN
                mdec仮単価８ = .mdecSDKINS
                mdec仮単価９ = .mdecSDKIN
            End If
        End With
        ' mintSOUGAKU is copied onto the row so the row carries the same mode that drives every
        ' choice below.
        With gudtSITZM(intline)
            .mintSOUGAKU = gobjSiire.mudtSIIRE(0).mintSOUGAKU

            ' DKINN tracks DKINS when mintSOUGAKU is 1 and DKIN when it is 0. Where source and
            ' target match, the value is copied; otherwise FncTAX_Comp is called, with True when
            ' the target is in S form and False when it is in base form. DKIN prefers DKINN over
            ' DKINS as its source.
            If mintDKINFLG = 0 Then
                If mintDKINNFLG = 1 Then
                    If gobjSiire.mudtSIIRE(0).mintSOUGAKU = 1 Then
                        .mdecDKIN = FncTAX_Comp(.mdecDKINN, False, .mintBUMON, .mintTAXKUBN, .mintSDATE)
                    Else
                        .mdecDKIN = .mdecDKINN
                    End If
                    mintDKINFLG = 1
                ElseIf mintDKINSFLG = 1 Then
                    .mdecDKIN = FncTAX_Comp(.mdecDKINS, False, .mintBUMON, .mintTAXKUBN, .mintSDATE)
                    mintDKINFLG = 1
                End If
            End If
            If mintDKINSFLG = 0 Then
                If mintDKINNFLG = 1 Then
                    If gobjSiire.mudtSIIRE(0).mintSOUGAKU = 0 Then
                        .mdecDKINS = FncTAX_Comp(.mdecDKINN, True, .mintBUMON, .mintTAXKUBN, .mintSDATE)
                    Else
                        .mdecDKINS = .mdecDKINN
                    End If
                    mintDKINSFLG = 1
                ElseIf mintDKINFLG = 1 Then
                    .mdecDKINS = FncTAX_Comp(.mdecDKIN, True, .mintBUMON, .mintTAXKUBN, .mintSDATE)
                    mintDKINSFLG = 1
                End If
            End If
            ' Order matters here. If only DKINS is flagged, DKIN was derived from it above, so
            ' DKINN is built from that DKIN through the mintDKINFLG branch rather than straight
            ' from DKINS.
            If mintDKINNFLG = 0 Then
                If mintDKINFLG = 1 Then
                    If gobjSiire.mudtSIIRE(0).mintSOUGAKU = 1 Then
                        .mdecDKINN = FncTAX_Comp(.mdecDKIN, True, .mintBUMON, .mintTAXKUBN, .mintSDATE)
                    Else
                        .mdecDKINN = .mdecDKIN
                    End If
                    mintDKINNFLG = 1
                ElseIf mintDKINSFLG = 1 Then
                    If gobjSiire.mudtSIIRE(0).mintSOUGAKU = 0 Then
                        .mdecDKINN = FncTAX_Comp(.mdecDKINS, False, .mintBUMON, .mintTAXKUBN, .mintSDATE)
                    Else
                        .mdecDKINN = .mdecDKINS
                    End If
                    mintDKINNFLG = 1
                End If
            End If
            ' Dividing by KOSU only fills units still unknown after the conversions above, and the
            ' result is not fed back into them. For example, with only DKEI = 1000 and KOSU = 4,
            ' DKIN becomes 250, while DKINS and DKINN are left to the later steps. A zero
            ' .mdecKOSU makes the Decimal division throw DivideByZeroException.
            If mintDKINFLG = 0 Then
                If mintDKEIFLG = 1 Then
                    .mdecDKIN = .mdecDKEI / .mdecKOSU
                    mintDKINFLG = 1
                End If
            End If
            If mintDKINSFLG = 0 Then
                If mintDKEISFLG = 1 Then
                    .mdecDKINS = .mdecDKEIS / .mdecKOSU
                    mintDKINSFLG = 1
                End If
            End If
            If mintDKINNFLG = 0 Then
                If mintDKEINFLG = 1 Then
                    .mdecDKINN = .mdecDKEIN / .mdecKOSU
                    mintDKINNFLG = 1
                End If
            End If

            ' Here the totals are divided before the SDKIN conversions run, unlike in the DKIN
            ' group, so an SDKIN member derived from its total is then propagated to the other
            ' two.
            If mintSDKINFLG = 0 Then
                If mintSDKEIFLG = 1 Then
                    .mdecSDKIN = .mdecSDKEI / .mdecKOSU
                    mintSDKINFLG = 1
                End If
            End If
            If mintSDKINSFLG = 0 Then
                If mintSDKEISFLG = 1 Then
                    .mdecSDKINS = .mdecSDKEIS / .mdecKOSU
                    mintSDKINSFLG = 1
                End If
            End If
            If mintSDKINNFLG = 0 Then
                If mintSDKEINFLG = 1 Then
                    .mdecSDKINN = .mdecSDKEIN / .mdecKOSU
                    mintSDKINNFLG = 1
                End If
            End If
            ' The SDKIN group uses the same conversion rules as the DKIN group, with SDKINN
            ' tracking SDKINS when mintSOUGAKU is 1 and SDKIN when it is 0.
            If mintSDKINFLG = 0 Then
                If mintSDKINNFLG = 1 Then
                    If gobjSiire.mudtSIIRE(0).mintSOUGAKU = 1 Then
                        .mdecSDKIN = FncTAX_Comp(.mdecSDKINN, False, .mintBUMON, .mintTAXKUBN, .mintSDATE)
                    Else
                        .mdecSDKIN = .mdecSDKINN
                    End If
                    mintSDKINFLG = 1
                ElseIf mintSDKINSFLG = 1 Then
                    .mdecSDKIN = FncTAX_Comp(.mdecSDKINS, False, .mintBUMON, .mintTAXKUBN, .mintSDATE)
                    mintSDKINFLG = 1
                End If
            End If
            If mintSDKINSFLG = 0 Then
                If mintSDKINNFLG = 1 Then
                    If gobjSiire.mudtSIIRE(0).mintSOUGAKU = 0 Then
                        .mdecSDKINS = FncTAX_Comp(.mdecSDKINN, True, .mintBUMON, .mintTAXKUBN, .mintSDATE)
                    Else
                        .mdecSDKINS = .mdecSDKINN
                    End If
                    mintSDKINSFLG = 1
                ElseIf mintSDKINFLG = 1 Then
                    .mdecSDKINS = FncTAX_Comp(.mdecSDKIN, True, .mintBUMON, .mintTAXKUBN, .mintSDATE)
                    mintSDKINSFLG = 1
                End If
            End If
            If mintSDKINNFLG = 0 Then
                If mintSDKINFLG = 1 Then
                    If gobjSiire.mudtSIIRE(0).mintSOUGAKU = 1 Then
                        .mdecSDKINN = FncTAX_Comp(.mdecSDKIN, True, .mintBUMON, .mintTAXKUBN, .mintSDATE)
                    Else
                        .mdecSDKINN = .mdecSDKIN
                    End If
                    mintSDKINNFLG = 1
                ElseIf mintSDKINSFLG = 1 Then
                    If gobjSiire.mudtSIIRE(0).mintSOUGAKU = 0 Then
                        .mdecSDKINN = FncTAX_Comp(.mdecSDKINS, False, .mintBUMON, .mintTAXKUBN, .mintSDATE)
                    Else
                        .mdecSDKINN = .mdecSDKINS
                    End If
                    mintSDKINNFLG = 1
                End If
            End If
            ' Once any SDKIN member is known, all three DKIN values are rebuilt from it through
            ' FncSDkin_Dkin with .mdecBUDUMI_P and .mdecBUDUMI_KIN, replacing any DKIN values
            ' taken from the import or derived above. SDKINN wins over SDKIN, which wins over
            ' SDKINS. A source in S form first goes through FncTAX_Comp with False, so
            ' FncSDkin_Dkin always receives a base-form value.
            If mintSDKINNFLG = 1 Then
                If gobjSiire.mudtSIIRE(0).mintSOUGAKU = 1 Then
                    .mdecDKIN = FncSDkin_Dkin(FncTAX_Comp(.mdecSDKINN, False, .mintBUMON, .mintTAXKUBN, .mintSDATE), .mdecBUDUMI_P, .mdecBUDUMI_KIN)
                    .mdecDKINS = FncTAX_Comp(.mdecDKIN, True, .mintBUMON, .mintTAXKUBN, .mintSDATE)
                    .mdecDKINN = .mdecDKINS
                Else
                    .mdecDKIN = FncSDkin_Dkin(.mdecSDKINN, .mdecBUDUMI_P, .mdecBUDUMI_KIN)
                    .mdecDKINS = FncTAX_Comp(.mdecDKIN, True, .mintBUMON, .mintTAXKUBN, .mintSDATE)
                    .mdecDKINN = .mdecDKIN
                End If
                mintDKINFLG = 1
                mintDKINSFLG = 1
                mintDKINNFLG = 1
            ElseIf mintSDKINFLG = 1 Then
                .mdecDKIN = FncSDkin_Dkin(.mdecSDKIN, .mdecBUDUMI_P, .mdecBUDUMI_KIN)
                .mdecDKINS = FncTAX_Comp(.mdecDKIN, True, .mintBUMON, .mintTAXKUBN, .mintSDATE)
                If gobjSiire.mudtSIIRE(0).mintSOUGAKU = 1 Then
                    .mdecDKINN = .mdecDKINS
                Else
                    .mdecDKINN = .mdecDKIN
                End If
                mintDKINFLG = 1
                mintDKINSFLG = 1
                mintDKINNFLG = 1
            ElseIf mintSDKINSFLG = 1 Then
                .mdecDKIN = FncSDkin_Dkin(FncTAX_Comp(.mdecSDKINS, False, .mintBUMON, .mintTAXKUBN, .mintSDATE), .mdecBUDUMI_P, .mdecBUDUMI_KIN)
                .mdecDKINS = FncTAX_Comp(.mdecDKIN, True, .mintBUMON, .mintTAXKUBN, .mintSDATE)
                If gobjSiire.mudtSIIRE(0).mintSOUGAKU = 1 Then
                    .mdecDKINN = .mdecDKINS
                Else
                    .mdecDKINN = .mdecDKIN
                End If
                mintDKINFLG = 1
                mintDKINSFLG = 1
                mintDKINNFLG = 1
            End If
            ' All SDKIN flags can only still be 0 here when no SDKIN source existed, so the
            ' direction reverses: SDKIN is derived from DKIN through FncDkin_SDkin, and the other
            ' two follow from it.
            If mintDKINFLG = 1 Then
                If mintSDKINFLG = 0 And mintSDKINSFLG = 0 And mintSDKINNFLG = 0 Then
                    .mdecSDKIN = FncDkin_SDkin(.mdecDKIN, .mdecBUDUMI_P, .mdecBUDUMI_KIN)
                    .mdecSDKINS = FncTAX_Comp(.mdecSDKIN, True, .mintBUMON, .mintTAXKUBN, .mintSDATE)
                    If gobjSiire.mudtSIIRE(0).mintSOUGAKU = 1 Then
                        .mdecSDKINN = .mdecSDKINS
                    Else
                        .mdecSDKINN = .mdecSDKIN
                    End If
                    mintSDKINFLG = 1
                    mintSDKINSFLG = 1
                    mintSDKINNFLG = 1
                End If
            End If
            ' Fields still unknown take the product fallbacks. The N field takes the base fallback
            ' when mintSOUGAKU is 0 and the S fallback otherwise, which matches the tracking rule
            ' above.
            If mintDKINFLG = 0 Then
                .mdecDKIN = mdec仮単価１
            End If
            If mintDKINSFLG = 0 Then
                .mdecDKINS = mdec仮単価２
            End If
            If mintDKINNFLG = 0 Then
                If gobjSiire.mudtSIIRE(0).mintSOUGAKU = 0 Then
                    .mdecDKINN = mdec仮単価１
                Else
                    .mdecDKINN = mdec仮単価２
                End If
            End If
            If mintSDKINFLG = 0 Then
                .mdecSDKIN = mdec仮単価７
            End If
            If mintSDKINSFLG = 0 Then
                .mdecSDKINS = mdec仮単価８
            End If
            If mintSDKINNFLG = 0 Then
                If gobjSiire.mudtSIIRE(0).mintSOUGAKU = 0 Then
                    .mdecSDKINN = mdec仮単価７
                Else
                    .mdecSDKINN = mdec仮単価８
                End If
            End If

            ' Totals not flagged are recomputed from the final unit price and rounded by
            ' Fnc4Out5in with mintDKEI_Hasu and 0 digits; for example, DKIN 250 times KOSU 4 gives
            ' DKEI 1000. Flagged totals are kept even if they differ from unit price times KOSU.
            If mintDKEIFLG = 0 Then
                .mdecDKEI = Fnc4Out5in(.mdecDKIN * .mdecKOSU, mintDKEI_Hasu, 0)
            End If
            If mintDKEISFLG = 0 Then
                .mdecDKEIS = Fnc4Out5in(.mdecDKINS * .mdecKOSU, mintDKEI_Hasu, 0)
            End If
            If mintDKEINFLG = 0 Then
                .mdecDKEIN = Fnc4Out5in(.mdecDKINN * .mdecKOSU, mintDKEI_Hasu, 0)
            End If


            ' Unlike most flags above, this block runs when its flag is 1. gobj共通Budumi is given
            ' SDKIN, BUDUMI_P, mintBUDUMI_Hasu and 0 digits, and BUDUMI_PKIN is its
            ' mdecBUDUMIInData minus SDKIN, so this block depends on SDKIN being final.
            ' BUDUMI_PKEI is that amount times KOSU, with no rounding.
            If mintBUDUMI_PKINFLG = 1 Then
                gobj共通Budumi.mdecBUDUMIOutData = .mdecSDKIN
                gobj共通Budumi.mdecBUDUMIP = .mdecBUDUMI_P
                gobj共通Budumi.mintInType = mintBUDUMI_Hasu
                gobj共通Budumi.mintInKeta = 0
                gobj共通Budumi.subBUDUMIIN()
                .mdecBUDUMI_PKIN = gobj共通Budumi.mdecBUDUMIInData - .mdecSDKIN
                .mdecBUDUMI_PKEI = .mdecBUDUMI_PKIN * .mdecKOSU
            End If

            ' A zero SDKIN forces BUDUMI_KEI to 0; otherwise BUDUMI_KEI is BUDUMI_KIN times KOSU,
            ' with no rounding.
            If mintBUDUMIKEIFLG = 1 Then
                If .mdecSDKIN = 0 Then
                    .mdecBUDUMI_KEI = 0
                Else
                    .mdecBUDUMI_KEI = .mdecBUDUMI_KIN * .mdecKOSU
                End If
            End If

            ' The SDKEI totals use the same mintDKEI_Hasu rounding as the DKEI totals.
            If mintSDKEIFLG = 0 Then
                .mdecSDKEI = Fnc4Out5in(.mdecSDKIN * .mdecKOSU, mintDKEI_Hasu, 0)
            End If
            If mintSDKEISFLG = 0 Then
                .mdecSDKEIS = Fnc4Out5in(.mdecSDKINS * .mdecKOSU, mintDKEI_Hasu, 0)
            End If
            If mintSDKEINFLG = 0 Then
                .mdecSDKEIN = Fnc4Out5in(.mdecSDKINN * .mdecKOSU, mintDKEI_Hasu, 0)
            End If

            ' The UKIN group follows the same conversion and tracking rules as DKIN but has no
            ' link to SDKIN. Its totals are divided by KOSU only after the conversions, so a unit
            ' derived from a total is not propagated to its siblings.
            If mintUKINFLG = 0 Then
                If mintUKINNFLG = 1 Then
                    If gobjSiire.mudtSIIRE(0).mintSOUGAKU = 1 Then
                        .mdecUKIN = FncTAX_Comp(.mdecUKINN, False, .mintBUMON, .mintTAXKUBN, .mintSDATE)
                    Else
                        .mdecUKIN = .mdecUKINN
                    End If
                    mintUKINFLG = 1
                ElseIf mintUKINSFLG = 1 Then
                    .mdecUKIN = FncTAX_Comp(.mdecUKINS, False, .mintBUMON, .mintTAXKUBN, .mintSDATE)
                    mintUKINFLG = 1
                End If
            End If
            If mintUKINSFLG = 0 Then
                If mintUKINNFLG = 1 Then
                    If gobjSiire.mudtSIIRE(0).mintSOUGAKU = 0 Then
                        .mdecUKINS = FncTAX_Comp(.mdecUKINN, True, .mintBUMON, .mintTAXKUBN, .mintSDATE)
                    Else
                        .mdecUKINS = .mdecUKINN
                    End If
                    mintUKINSFLG = 1
                ElseIf mintUKINFLG = 1 Then
                    .mdecUKINS = FncTAX_Comp(.mdecUKIN, True, .mintBUMON, .mintTAXKUBN, .mintSDATE)
                    mintUKINSFLG = 1
                End If
            End If
            If mintUKINNFLG = 0 Then
                If mintUKINFLG = 1 Then
                    If gobjSiire.mudtSIIRE(0).mintSOUGAKU = 1 Then
                        .mdecUKINN = FncTAX_Comp(.mdecUKIN, True, .mintBUMON, .mintTAXKUBN, .mintSDATE)
                    Else
                        .mdecUKINN = .mdecUKIN
                    End If
                    mintUKINNFLG = 1
                ElseIf mintUKINSFLG = 1 Then
                    If gobjSiire.mudtSIIRE(0).mintSOUGAKU = 0 Then
                        .mdecUKINN = FncTAX_Comp(.mdecUKINS, False, .mintBUMON, .mintTAXKUBN, .mintSDATE)
                    Else
                        .mdecUKINN = .mdecUKINS
                    End If
                    mintUKINNFLG = 1
                End If
            End If
            If mintUKINFLG = 0 Then
                If mintUKEIFLG = 1 Then
                    .mdecUKIN = .mdecUKEI / .mdecKOSU
                    mintUKINFLG = 1
                End If
            End If
            If mintUKINSFLG = 0 Then
                If mintUKEISFLG = 1 Then
                    .mdecUKINS = .mdecUKEIS / .mdecKOSU
                    mintUKINSFLG = 1
                End If
            End If
            If mintUKINNFLG = 0 Then
                If mintUKEINFLG = 1 Then
                    .mdecUKINN = .mdecUKEIN / .mdecKOSU
                    mintUKINNFLG = 1
                End If
            End If

            ' Leftover UKIN fields take fallbacks 4 and 5, with UKINN choosing between them by
            ' mintSOUGAKU.
            If mintUKINFLG = 0 Then
                .mdecUKIN = mdec仮単価４
            End If
            If mintUKINSFLG = 0 Then
                .mdecUKINS = mdec仮単価５
            End If
            If mintUKINNFLG = 0 Then
                If gobjSiire.mudtSIIRE(0).mintSOUGAKU = 0 Then
                    .mdecUKINN = mdec仮単価４
                Else
                    .mdecUKINN = mdec仮単価５
                End If
            End If

            ' The UKIN totals are rounded with mintUKEI_Hasu rather than mintDKEI_Hasu.
            If mintUKEIFLG = 0 Then
                .mdecUKEI = Fnc4Out5in(.mdecUKIN * .mdecKOSU, mintUKEI_Hasu, 0)
            End If
            If mintUKEISFLG = 0 Then
                .mdecUKEIS = Fnc4Out5in(.mdecUKINS * .mdecKOSU, mintUKEI_Hasu, 0)
            End If
            If mintUKEINFLG = 0 Then
                .mdecUKEIN = Fnc4Out5in(.mdecUKINN * .mdecKOSU, mintUKEI_Hasu, 0)
            End If

        End With
    End Sub


    ''' <summary>
    ''' Passes the value, rounding type and digit count into the shared gobj4Out5In object, runs
    ''' sub4Out5In and returns its mdecOutData. Because the object is shared, each call overwrites
    ''' the inputs and output of the previous one.
    ''' </summary>
    Private Function Fnc4Out5in(ByVal decSouData As Decimal, _
                                ByVal intHasu As Integer, _
                                ByVal intKeta As Integer) As Decimal

        Fnc4Out5in = 0

        With gobj4Out5In
            .mdecInData = decSouData
            .mintInType = intHasu
            .mintInKETA = intKeta
            Call .sub4Out5In()
            Fnc4Out5in = .mdecOutData
        End With

    End Function


    ''' <summary>
    ''' Returns True only when the read file exists and opens for read-write, and the OK and NG
    ''' files, where present, also open; a missing OK or NG file is not an error. Each opened stream
    ''' is left open with its lock flag set. Each later check runs only while the result is still
    ''' True, so a failure leaves the earlier files held.
    ''' </summary>
    Private Function FncFile_Check() As Boolean

        FncFile_Check = True
        '-------------------------------------------------------------------------------
        '   読込ファイル存在チェック
        '-------------------------------------------------------------------------------
        If System.IO.File.Exists(gstrReadFile) Then
            ' The first open is a probe: File.Open with ReadWrite throws if another process holds
            ' the file. The stream is then closed so the StreamReader can read the file.
            Try
                Fs_READ = System.IO.File.Open(gstrReadFile, System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite)
                Fs_READ.Close()
                Dim sr As New System.IO.StreamReader(gstrReadFile, System.Text.Encoding.Default)
                Dim line As String     '読込行
                Dim mintcnt As Integer '全体のレコード数
                ' Each line read until Peek returns -1 counts as one record.
                mintcnt = 0
                ' 読み込みできる文字がなくなるまで繰り返す
                Do While sr.Peek() <> -1
                    ' ファイルを 1 行ずつ読み込む
                    mintcnt = mintcnt + 1
                    line = sr.ReadLine
                Loop
                ' Each header flag above 0 removes one line from the count, so a 12-line file with
                ' both flags set shows 10. Format "#,##0" adds group separators, so 1234 displays
                ' as 1,234.
                If gint1LineFlag > 0 Then
                    mintcnt = mintcnt - 1
                End If
                If gint2LineFlag > 0 Then
                    mintcnt = mintcnt - 1
                End If
                ' StreamReader を閉じる
                sr.Close()
                ' After counting, the file is reopened and left open, and gblnRead_File_Lock
                ' records that it is held.
                Fs_READ = System.IO.File.Open(gstrReadFile, System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite)
                gblnRead_File_Lock = True
                lblRead_Co.Text = Format(mintcnt, "#,##0")
                lblRead_Co.Refresh()

            Catch exError As Exception
                ' Any exception in the Try block, including one raised while counting lines, is
                ' reported as the file being in use. The message box appears only when not
                ' auto-running, while the log entry is written in both modes.
                If gblnAutoRun = False Then
                    MsgBox("読込ファイルは使用中です。")
                    gobjCommDB.psbログ出力("読込ファイルは使用中です。")
                Else
                    gobjCommDB.psbログ出力("読込ファイルは使用中です。")
                End If
                FncFile_Check = False
            End Try
        Else
            If gblnAutoRun = False Then
                MsgBox("処理対象はありませんでした。")
                gobjCommDB.psbログ出力("処理対象はありませんでした。")
            Else
                gobjCommDB.psbログ出力("処理対象はありませんでした。")
            End If
            FncFile_Check = False
        End If
        If FncFile_Check = True Then
            '-------------------------------------------------------------------------------
            '   正常用ファイル存在チェック
            '-------------------------------------------------------------------------------
            If System.IO.File.Exists(gstrOKFile) Then
                ' The OK file is checked only after the read file has passed, and it is held open
                ' in the same way.
                Try
                    Fs_OK = System.IO.File.Open(gstrOKFile, System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite)
                    gblnOK_File_Lock = True
                Catch exError As Exception
                    If gblnAutoRun = False Then
                        MsgBox("正常読込ファイルは使用中です。")
                        gobjCommDB.psbログ出力("正常読込ファイルは使用中です。")
                    Else
                        gobjCommDB.psbログ出力("正常読込ファイルは使用中です。")
                    End If
                    FncFile_Check = False
                End Try
            Else
            End If
        End If
        '-------------------------------------------------------------------------------
        '   エラーファイル存在チェック
        '-------------------------------------------------------------------------------
        If FncFile_Check = True Then
            If System.IO.File.Exists(gstrNGFile) Then
                Try
                    Fs_NG = System.IO.File.Open(gstrNGFile, System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite)
                    gblnNG_File_Lock = True
                Catch exError As Exception
                    ' A failure on the NG file is logged through psbログ出力ERR_LOG with gstrPGMID,
                    ' instead of the plain log used for the other two files.
                    If gblnAutoRun = False Then
                        MsgBox("エラーファイルは使用中です。")
                        gobjCommDB.psbログ出力ERR_LOG(gstrPGMID, "エラーファイルは使用中です。", Nothing)
                    Else
                        gobjCommDB.psbログ出力ERR_LOG(gstrPGMID, "エラーファイルは使用中です。", Nothing)
                    End If
                    FncFile_Check = False
                End Try
            Else
            End If
        End If
    End Function

    ''' <summary>
    ''' Records each (SIIRE, DENP, GYO) triple in gdtbDenpGyo and returns True the first time a
    ''' triple is seen and False for a repeat; for example, (1, 100, 1) returns True on the first
    ''' call and False on the second. Rows.Find with three values needs the table's primary key to
    ''' be those three columns in this order, otherwise it throws.
    ''' </summary>
    Private Function FncGyo_Check_Main(ByVal intSIIRE As Integer, _
                     ByVal intDENP As Integer, _
                     ByVal intGYO As Integer) As Boolean
        Dim DR As DataRow
        Dim mobjKey(2) As Object
        FncGyo_Check_Main = True
        mobjKey(0) = intSIIRE
        mobjKey(1) = intDENP
        mobjKey(2) = intGYO
        DR = gdtbDenpGyo.Rows.Find(mobjKey)
        If DR Is Nothing Then
            'データが存在しなかった場合
            DR = gdtbDenpGyo.NewRow()
            DR("SIIRE") = intSIIRE
            DR("DENP") = intDENP
            DR("GYO") = intGYO
            gdtbDenpGyo.Rows.Add(DR)
        Else
            FncGyo_Check_Main = False
        End If
    End Function

    ''' <summary>
    ''' Loads the screen definition XML into mXml画面定義 and then runs subXml_to_項目Data. When the file
    ''' is absent, subXML_NoFile runs first instead. A deserialization failure shows message 90/90,
    ''' closes the form and skips subXml_to_項目Data.
    ''' </summary>
    Private Sub subXml_画面定義_Read()
        Dim objXmlReader As StreamReader
        Dim exERR As Exception
        With gobjCommDB
            ' When gintSYS_TYPE is 1, the copy in the system directory is preferred and the
            ' application path is the fallback; any other type uses only the application path.
            If .gintSYS_TYPE = 1 Then
                mstrXml画面定義_File = .mstrSYSTEM_DIR & mstr画面定義_File
                If System.IO.File.Exists(mstrXml画面定義_File) = False Then
                    mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File
                End If
            Else
                mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File
            End If
        End With

        If System.IO.File.Exists(mstrXml画面定義_File) = True Then
            'XML ファイルの読み込み

            objXmlReader = New StreamReader(mstrXml画面定義_File, Shift_JIS)

            Try
                ' The file is read as Shift_JIS and deserialized by the shared serializer. A parse
                ' error, or a result that is not XmlData (which makes DirectCast throw), lands in
                ' the Catch.
                mXml画面定義 = DirectCast(serializer.Deserialize(objXmlReader), XmlData)
                objXmlReader.Close()
                subXml_to_項目Data()
            Catch exERR
                '**************************************************
                With gobjCommDB
                    ' The message text is shown only when FncGET_MSG returns True.
                    If .FncGET_MSG(90, 90) Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                '**************************************************
                objXmlReader.Close()
                Me.Close()
                Exit Sub
            End Try
        Else
            'XMLファイルなしの場合
            Call subXML_NoFile()
            ' subXml_to_項目Data runs on both the file and no-file paths, so it must cope with
            ' whatever subXML_NoFile leaves in place.
            subXml_to_項目Data()
        End If
    End Sub


End Class
