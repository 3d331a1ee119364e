Option Strict Off
Option Explicit On

Imports Npgsql

Namespace clsSITZ

    '仕入伝票 明細行
    Public Structure udtSITZM
        ''' <summary>
        ''' Written as the line number only when PintInsert_Gyo_Type is 1; otherwise the array index
        ''' is used.
        ''' </summary>
        Dim intLine As Integer
        ''' <summary>
        ''' Written only when gblnUseDataTanto is True; otherwise every line gets mlngTANTO.
        ''' </summary>
        Dim lngTANTO As Long
        Dim intMAKER As Integer
        Dim intBUMON As Integer
        Dim lngJAN As Long
        Dim intTOKUBAI As Integer
        Dim intHAHOU As Integer
        Dim intITAK As Integer
        Dim intTAXKUBN As Integer
        Dim decKOSU As Decimal
        Dim decDKIN As Decimal
        Dim decDKINS As Decimal
        Dim decDKINN As Decimal
        Dim decUKIN As Decimal
        Dim decUKINS As Decimal
        Dim decUKINN As Decimal
        Dim decDKEI As Decimal
        Dim decDKEIS As Decimal
        Dim decDKEIN As Decimal
        Dim decUKEI As Decimal
        Dim decUKEIS As Decimal
        Dim decUKEIN As Decimal
        Dim intZKOSIN As Integer
        Dim strHINBAN As String
        Dim intCOLONO As Integer
        Dim intSIZENO As Integer
        Dim intKISETU As Integer
        Dim strCOLONAME As String
        Dim strSIZENAME As String
        Dim decBUDUMI_P As Decimal
        Dim decBUDUMI_PKIN As Decimal
        Dim decBUDUMI_PKEI As Decimal
        Dim decBUDUMI_KIN As Decimal
        Dim decBUDUMI_KEI As Decimal
        Dim decSDKIN As Decimal
        Dim decSDKINS As Decimal
        Dim decSDKINN As Decimal
        Dim decSDKEI As Decimal
        Dim decSDKEIS As Decimal
        Dim decSDKEIN As Decimal
        Dim intERR As Integer
    End Structure

    '仕入伝票 トレール（合計）
    Public Structure udtSITZT
        Dim intGYO As Integer
        Dim lngTANTO As Long
        Dim decTKOSU As Decimal
        Dim decTDKEI As Decimal
        Dim decTDKEIS As Decimal
        Dim decTDKEIN As Decimal
        Dim decTUKEI As Decimal
        Dim decTUKEIS As Decimal
        Dim decTUKEIN As Decimal
        Dim decSZEI_TAISYO_D As Decimal
        Dim decSZEI_TAISYO_U As Decimal
        Dim decSZEI_TAISYO_SD As Decimal
        Dim decUZEI_TAISYO_D As Decimal
        Dim decUZEI_TAISYO_U As Decimal
        Dim decHZEI_TAISYO_D As Decimal
        Dim decHZEI_TAISYO_U As Decimal
        Dim decNEBIKI As Decimal
        Dim decSORYO As Decimal
        Dim decTAXKIN As Decimal
        Dim intITAK As Integer
        Dim decSKEI As Decimal
        Dim lngTEGATA As Long
        Dim intTEDATE As Integer
        Dim decTESURYO As Decimal
        Dim lngZAN As Long
        Dim strMEMO As String
        Dim intDENPR As Integer
        Dim decTSDKEI As Decimal
        Dim decTSDKEIS As Decimal
        Dim decTSDKEIN As Decimal
    End Structure

    '仕入伝票 キー
    Public Structure udtSITZKey
        ''' <summary>
        ''' The insert does not read this field; subKey_Param binds the class field mintKaisya as
        ''' the company instead.
        ''' </summary>
        Dim intKAISYA As Integer
        Dim intS_DATE As Integer
        Dim intTENPO As Integer
        Dim intKUBN As Integer
        Dim intSIIRE As Integer
        ''' <summary>
        ''' FncSITZ_Insert_Syori overwrites any caller value; after the call it holds the number
        ''' that was assigned.
        ''' </summary>
        Dim intSEQ As Integer
        Dim intDDATE As Integer
        Dim intDENP As Integer
        Dim intCYOUAI As Integer
    End Structure

    ''' <summary>
    ''' 仕入伝票の登録：キー・トレール（sitzt）と明細 1～mintM_udt_Max（sitzm）を１トランザクションで書く。
    ''' </summary>
    Public Class mclsSITZ
        ''' <summary>
        ''' Must be open; the insert begins its transaction on this connection.
        ''' </summary>
        Public mcnnMate As NpgsqlConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mintKaisya As Integer
        Public mlngTANTO As Long
        Public mstrPGMID As String
        Public mintTNMTNO As Integer
        ''' <summary>
        ''' Used 1-based: index 0 is never read, and elements 1 through mintM_udt_Max must exist.
        ''' </summary>
        Public mudtM() As udtSITZM
        ''' <summary>
        ''' With 0, the loop writes no lines and only the header row is inserted.
        ''' </summary>
        Public mintM_udt_Max As Integer
        Public mudtT As udtSITZT
        Public mudtKey As udtSITZKey
        '1:明細の行番号をそのまま使う 0:1 から振り直す
        Public PintInsert_Gyo_Type As Integer
        'True:明細の担当者はデータのもの False:mlngTANTO
        Public gblnUseDataTanto As Boolean

        Public Function FncSITZ_Insert_Syori() As Boolean
            ' The number lookup, header and lines share one transaction, so a slip is saved
            ' completely or not at all.
            Dim trnSITZ As NpgsqlTransaction = mcnnMate.BeginTransaction()
            Try
                With mudtKey
                    ' The next number is the highest seq for the same company, date, store, kubn
                    ' and supplier plus one; COALESCE gives 1 for the first slip. Example: if 1, 2
                    ' and 4 exist, the result is 5.
                    Dim cmdSEQ As New NpgsqlCommand("SELECT COALESCE(MAX(seq), 0) + 1 FROM sitzt WHERE kaisya = @k AND s_date = @d AND tenpo = @t AND kubn = @u AND siire = @s", mcnnMate, trnSITZ)
                    subKey_Param(cmdSEQ)
                    ' This must come before the inserts, because subKey_Param binds intSEQ as @q
                    ' for the header and every line.
                    .intSEQ = CInt(cmdSEQ.ExecuteScalar())
                End With

                ' The INSERT has no column list, so the values must follow the sitzt column order
                ' exactly; moving a parameter in this text moves its value to a different column.
                Dim cmdT As New NpgsqlCommand("INSERT INTO sitzt VALUES (@k, @d, @t, @u, @s, @q, @dd, @dp, @cy, @tanto, @tnmt, @pgm, " &
                    "@tkosu, @tdkei, @tdkeis, @tdkein, @tukei, @tukeis, @tukein, @szd, @szu, @szsd, @uzd, @uzu, @hzd, @hzu, " &
                    "@nebiki, @soryo, @taxkin, @tsdkei, @tsdkeis, @tsdkein)", mcnnMate, trnSITZ)
                ' A parameter belongs to one command, so the key is bound again for each command.
                subKey_Param(cmdT)
                With cmdT.Parameters
                    .AddWithValue("dd", mudtKey.intDDATE)
                    .AddWithValue("dp", mudtKey.intDENP)
                    .AddWithValue("cy", mudtKey.intCYOUAI)
                    ' The header always stores mlngTANTO, whatever gblnUseDataTanto says.
                    .AddWithValue("tanto", mlngTANTO)
                    .AddWithValue("tnmt", mintTNMTNO)
                    .AddWithValue("pgm", mstrPGMID)
                    .AddWithValue("tkosu", mudtT.decTKOSU)
                    .AddWithValue("tdkei", mudtT.decTDKEI)
                    .AddWithValue("tdkeis", mudtT.decTDKEIS)
                    .AddWithValue("tdkein", mudtT.decTDKEIN)
                    .AddWithValue("tukei", mudtT.decTUKEI)
                    .AddWithValue("tukeis", mudtT.decTUKEIS)
                    .AddWithValue("tukein", mudtT.decTUKEIN)
                    .AddWithValue("szd", mudtT.decSZEI_TAISYO_D)
                    .AddWithValue("szu", mudtT.decSZEI_TAISYO_U)
                    .AddWithValue("szsd", mudtT.decSZEI_TAISYO_SD)
                    .AddWithValue("uzd", mudtT.decUZEI_TAISYO_D)
                    .AddWithValue("uzu", mudtT.decUZEI_TAISYO_U)
                    .AddWithValue("hzd", mudtT.decHZEI_TAISYO_D)
                    .AddWithValue("hzu", mudtT.decHZEI_TAISYO_U)
                    .AddWithValue("nebiki", mudtT.decNEBIKI)
                    .AddWithValue("soryo", mudtT.decSORYO)
                    .AddWithValue("taxkin", mudtT.decTAXKIN)
                    .AddWithValue("tsdkei", mudtT.decTSDKEI)
                    .AddWithValue("tsdkeis", mudtT.decTSDKEIS)
                    .AddWithValue("tsdkein", mudtT.decTSDKEIN)
                End With
                cmdT.ExecuteNonQuery()

                Dim I As Integer
                ' The loop starts at 1 to match the 1-based mudtM.
                For I = 1 To mintM_udt_Max
                    ' Each line builds its own command in the same transaction; like the header,
                    ' the value order must match the sitzm columns.
                    Dim cmdM As New NpgsqlCommand("INSERT INTO sitzm VALUES (@k, @d, @t, @u, @s, @q, @gyo, @tanto, @maker, @bumon, @jan, " &
                        "@tokubai, @hahou, @itak, @taxkubn, @zkosin, @kosu, @dkin, @dkins, @dkinn, @ukin, @ukins, @ukinn, " &
                        "@dkei, @dkeis, @dkein, @ukei, @ukeis, @ukein, @hinban, @colono, @sizeno, @kisetu, @coloname, @sizename, " &
                        "@bp, @bpkin, @bpkei, @bkin, @bkei, @sdkin, @sdkins, @sdkinn, @sdkei, @sdkeis, @sdkein, @err)", mcnnMate, trnSITZ)
                    subKey_Param(cmdM)
                    With mudtM(I)
                        ' Example: lines with intLine 1, 3 and 7 store gyo 1, 3, 7 when the type
                        ' is 1, and 1, 2, 3 when it is 0.
                        cmdM.Parameters.AddWithValue("gyo", If(PintInsert_Gyo_Type = 1, .intLine, I))
                        cmdM.Parameters.AddWithValue("tanto", If(gblnUseDataTanto, .lngTANTO, mlngTANTO))
                        cmdM.Parameters.AddWithValue("maker", .intMAKER)
                        cmdM.Parameters.AddWithValue("bumon", .intBUMON)
                        cmdM.Parameters.AddWithValue("jan", .lngJAN)
                        cmdM.Parameters.AddWithValue("tokubai", .intTOKUBAI)
                        cmdM.Parameters.AddWithValue("hahou", .intHAHOU)
                        cmdM.Parameters.AddWithValue("itak", .intITAK)
                        cmdM.Parameters.AddWithValue("taxkubn", .intTAXKUBN)
                        cmdM.Parameters.AddWithValue("zkosin", .intZKOSIN)
                        cmdM.Parameters.AddWithValue("kosu", .decKOSU)
                        cmdM.Parameters.AddWithValue("dkin", .decDKIN)
                        cmdM.Parameters.AddWithValue("dkins", .decDKINS)
                        cmdM.Parameters.AddWithValue("dkinn", .decDKINN)
                        cmdM.Parameters.AddWithValue("ukin", .decUKIN)
                        cmdM.Parameters.AddWithValue("ukins", .decUKINS)
                        cmdM.Parameters.AddWithValue("ukinn", .decUKINN)
                        cmdM.Parameters.AddWithValue("dkei", .decDKEI)
                        cmdM.Parameters.AddWithValue("dkeis", .decDKEIS)
                        cmdM.Parameters.AddWithValue("dkein", .decDKEIN)
                        cmdM.Parameters.AddWithValue("ukei", .decUKEI)
                        cmdM.Parameters.AddWithValue("ukeis", .decUKEIS)
                        cmdM.Parameters.AddWithValue("ukein", .decUKEIN)
                        ' Strings left as Nothing in a line are sent as empty strings rather than
                        ' NULL; the same holds for coloname and sizename.
                        cmdM.Parameters.AddWithValue("hinban", If(.strHINBAN, ""))
                        cmdM.Parameters.AddWithValue("colono", .intCOLONO)
                        cmdM.Parameters.AddWithValue("sizeno", .intSIZENO)
                        cmdM.Parameters.AddWithValue("kisetu", .intKISETU)
                        cmdM.Parameters.AddWithValue("coloname", If(.strCOLONAME, ""))
                        cmdM.Parameters.AddWithValue("sizename", If(.strSIZENAME, ""))
                        cmdM.Parameters.AddWithValue("bp", .decBUDUMI_P)
                        cmdM.Parameters.AddWithValue("bpkin", .decBUDUMI_PKIN)
                        cmdM.Parameters.AddWithValue("bpkei", .decBUDUMI_PKEI)
                        cmdM.Parameters.AddWithValue("bkin", .decBUDUMI_KIN)
                        cmdM.Parameters.AddWithValue("bkei", .decBUDUMI_KEI)
                        cmdM.Parameters.AddWithValue("sdkin", .decSDKIN)
                        cmdM.Parameters.AddWithValue("sdkins", .decSDKINS)
                        cmdM.Parameters.AddWithValue("sdkinn", .decSDKINN)
                        cmdM.Parameters.AddWithValue("sdkei", .decSDKEI)
                        cmdM.Parameters.AddWithValue("sdkeis", .decSDKEIS)
                        cmdM.Parameters.AddWithValue("sdkein", .decSDKEIN)
                        cmdM.Parameters.AddWithValue("err", .intERR)
                    End With
                    cmdM.ExecuteNonQuery()
                Next
                ' Commit runs only after the header and every line have been written.
                trnSITZ.Commit()
                Return True
            Catch ex As Exception
                ' A failure anywhere undoes the whole slip; mudtKey.intSEQ still holds the number
                ' that was computed, although nothing was saved.
                trnSITZ.Rollback()
                ' mobjcommDB must be set, or logging the error itself throws inside the Catch.
                mobjcommDB.psbログ出力ERR_LOG(mstrPGMID, "仕入伝票登録エラー", ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Binds the same six key values to the number lookup, the header and every line, so all
        ''' rows of one slip carry the same key.
        ''' </summary>
        Private Sub subKey_Param(ByVal cmd As NpgsqlCommand)
            With mudtKey
                cmd.Parameters.AddWithValue("k", mintKaisya)
                cmd.Parameters.AddWithValue("d", .intS_DATE)
                cmd.Parameters.AddWithValue("t", .intTENPO)
                cmd.Parameters.AddWithValue("u", .intKUBN)
                cmd.Parameters.AddWithValue("s", .intSIIRE)
                cmd.Parameters.AddWithValue("q", .intSEQ)
            End With
        End Sub

    End Class

End Namespace
