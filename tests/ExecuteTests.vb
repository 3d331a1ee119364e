Option Strict Off
Option Explicit On

''' <summary>
''' Tests the execute step, run as a separate unattended process or on screen with F10 then F12. It
''' checks the slips in sitzt, their lines in sitzm, the OK and NG files and the read file. Some
''' tests first change a master, a definition row or a constraint to steer slip breaks, the stored
''' staff or a failure.
''' </summary>
Public Class ExecuteTests
    Private Shared Sub RunUnattended()
        ' Argument 1 gives the unattended run, as the closing log line below shows. The program
        ' must exit with 0 within two minutes.
        Dim p = Process.Start(New ProcessStartInfo("mono", "CsvImport.exe 1") With {.WorkingDirectory = AppDir, .UseShellExecute = False})
        Assert.True(p.WaitForExit(120000))
        Assert.Equal(0, p.ExitCode)
    End Sub

    <Fact>
    Public Sub UnattendedRunWritesSlipsResultFilesAndDeletesTheReadFile()
        ResetData()
        ' The third line's date 20261340 is invalid, so it goes to the NG file and slip 5001 keeps
        ' two lines.
        Prepare(ReadTests.Header &
                "1,20261210,,5001,1,1,4901234567894,,1,3,150,100,300,1,0,0,0" & vbLf &
                "1,20261210,,5001,2,1,4901234567894,,1,1,150,100,100,1,0,0,0" & vbLf &
                "1,20261340,,5001,3,1,4901234567894,,1,1,150,100,100,1,0,0,0" & vbLf &
                "2,20261211,,5002,1,1,4901234567894,,1,2,150,100,200,1,0,0,0" & vbLf, AddressOf ReadTests.NoRawCost)
        RunUnattended()
        ' Slip 5001 has quantities 3 and 1 at cost 100, giving 400, or 440 at the 10 % rate in
        ' force from 2026-10-01. Slip 5002 has 2, giving 200 and 220.
        Assert.Equal("5001:2:400:440,5002:1:200:220", Scalar("SELECT string_agg(denp || ':' || (SELECT count(*) FROM sitzm m WHERE m.seq = t.seq AND m.s_date = t.s_date AND m.tenpo = t.tenpo) || ':' || tdkei::int || ':' || tdkeis::int, ',' ORDER BY denp) FROM sitzt t"))
        Assert.Equal("400,200", Scalar("SELECT string_agg(szei_taisyo_sd::int::text, ',' ORDER BY denp) FROM sitzt").ToString())
        Assert.Equal("1,2", Scalar("SELECT string_agg(gyo::text, ',' ORDER BY gyo) FROM sitzm WHERE s_date = 20261210"))
        Dim ok = File.ReadAllLines(OkFile)
        Assert.Equal(3, ok.Length)
        Assert.StartsWith("正常,1,", ok(0))
        Assert.StartsWith("未処理エラー,3,", File.ReadAllLines(NgFile).Single())
        Assert.False(File.Exists(ReadFile))
        Assert.EndsWith("自動実行終了しました。", File.ReadAllLines(Path.Combine(Work, "LOG", "H0391MH.log")).Last())
    End Sub

    ''' <summary>F10 then F12 on the screen, with its closing message answered.</summary>
    Private Shared Sub ReadAndExecute(ByVal csv As String, Optional ByVal edit As Func(Of CsvImportForm.XmlData, CsvImportForm.XmlData) = Nothing)
        ' The caller's edit runs on top of NoRawCost, so the raw-cost and fee rows stay off in
        ' every test here.
        Prepare(ReadTests.Header & csv, Function(d) If(edit Is Nothing, ReadTests.NoRawCost(d), edit(ReadTests.NoRawCost(d))))
        Dim answers = Answer(Sub(f) f.Close())
        Dim form = Start()
        Press(form, 10)
        Press(form, 12)
        answers.Stop()
        Press(form, 1)
    End Sub

    Private Shared Function Slips() As String
        ' Gives each slip as denp/seq:line numbers:nebiki:soryo:taxkin, ordered by slip number
        ' then seq.
        Return Scalar("SELECT string_agg(denp || '/' || seq || ':' || (SELECT string_agg(gyo::text, ' ' ORDER BY gyo) FROM sitzm m WHERE (m.s_date, m.tenpo, m.kubn, m.siire, m.seq) = (t.s_date, t.tenpo, t.kubn, t.siire, t.seq)) || ':' || nebiki::int || ':' || soryo::int || ':' || taxkin::int, ',' ORDER BY denp, seq) FROM sitzt t").ToString()
    End Function

    <Fact>
    Public Sub SlipBreaksOnLineCountLine999AndKeyChange()
        ResetData()
        Sql("UPDATE systmmf SET sidengyo = 2")
        ReadAndExecute("1,20261210,,5001,1,1,4901234567894,,1,1,150,100,100,1,0,0,0" & vbLf &
                       "1,20261210,,5001,2,1,4901234567894,,1,1,150,100,100,1,0,0,0" & vbLf &
                       "1,20261210,,5001,3,1,4901234567894,,1,1,150,100,100,1,0,0,0" & vbLf &
                       "1,20261210,,5002,1,1,4901234567894,,1,1,150,100,100,1,0,0,0" & vbLf &
                       "1,20261210,,5002,999,1,4901234567894,,1,1,0,0,0,1,20,50,30" & vbLf &
                       "1,20261210,,5003,1,1,4901234567894,,1,1,150,100,100,1,0,0,0" & vbLf)
        Assert.Equal("5001/1:1 2:0:0:0,5001/2:1:0:0:0,5002/3:1 2:50:30:20,5003/4:1:0:0:0", Slips())
    End Sub

    <Fact>
    Public Sub InsertType1KeepsTheFileLineNumbers()
        ResetData()
        Sql("INSERT INTO snamemf VALUES (1, 999, 157, '', 1, 0)")
        ReadAndExecute("1,20261210,,5001,5,1,4901234567894,,1,1,150,100,100,1,0,0,0" & vbLf &
                       "1,20261210,,5001,7,1,4901234567894,,1,1,150,100,100,1,0,0,0" & vbLf)
        Assert.Equal("5001/1:5 7:0:0:0", Slips())
    End Sub

    <Theory>
    <InlineData("0001", 2)>
    <InlineData("0000", 1)>
    Public Sub SlipStaffComesFromTheDataOnlyWhenTheStaffRowIsRead(ByVal flag As String, ByVal staff As Integer)
        ResetData()
        ReadAndExecute("1,20261210,,5001,1,1,4901234567894,,1,1,150,100,100,2,0,0,0" & vbLf,
                       Function(d)
                           ' The third field switches reading of the staff row at column 14. With
                           ' 0001 the CSV's staff 2 is stored on both slip and line; with 0000
                           ' both take staff 1 from the settings file Prepare writes.
                           d.Xml担当者 = "Dummy,担当者," & flag & ",014,00000,001,0001,0013,1,"
                           Return d
                       End Function)
        Assert.Equal(staff & ":" & staff, Scalar("SELECT t.tanto || ':' || m.tanto FROM sitzt t JOIN sitzm m USING (kaisya, s_date, tenpo, kubn, siire, seq)"))
    End Sub

    <Fact>
    Public Sub FailedSlipStopsTheRunAndKeepsTheReadFile()
        ResetData()
        ' The constraint refuses slip 5002's line, whose kosu is 2. Finally drops it so later
        ' tests on the shared database are unaffected.
        Sql("ALTER TABLE sitzm ADD CONSTRAINT test_refuse CHECK (kosu <> 2)")
        Try
            ReadAndExecute("1,20261210,,5001,1,1,4901234567894,,1,1,150,100,100,1,0,0,0" & vbLf &
                           "1,20261210,,5002,1,1,4901234567894,,1,2,150,100,200,1,0,0,0" & vbLf &
                           "1,20261210,,5003,1,1,4901234567894,,1,1,150,100,100,1,0,0,0" & vbLf)
        Finally
            Sql("ALTER TABLE sitzm DROP CONSTRAINT test_refuse")
        End Try
        ' Storing stops at the failure: only slip 5001 is kept, the read file stays and no OK file
        ' is written.
        Assert.Equal("5001/1:1:0:0:0", Slips())
        Assert.True(File.Exists(ReadFile))
        Assert.False(File.Exists(OkFile))
    End Sub

    <Fact>
    Public Sub ExecuteCollectsTheStoresTickedInSettings()
        ResetData()
        Prepare(ReadTests.Header & "1,20261210,,5001,1,1,4901234567894,,1,1,150,100,100,1,0,0,0" & vbLf,
                Function(d)
                    d.Xml処理日付 = "Dummy,処理日付,0000,002,00001,001,0001,0008,1,"
                    Return d
                End Function)
        Dim answers = Answer(Sub(f)
                                 If TypeOf f Is FrmH0391MH_設定 Then
                                     Dim list = gFrm店舗選択.Controls(0).Controls.OfType(Of CheckedListBox).Single()
                                     ' Press 17 is Shift+F5. In its modal settings window, index 1
                                     ' of the store list is ticked before closing, which the
                                     ' assertion reads as store 2.
                                     list.SetItemChecked(1, True)
                                 End If
                                 f.Close()
                             End Sub)
        Dim form = Start()
        Press(form, 17)
        Press(form, 10)
        Press(form, 12)
        answers.Stop()
        Press(form, 1)
        Assert.Equal(New Integer() {1, 2}, {gintTenpo_max, gintTenpo(1)})
    End Sub
End Class
