Option Strict Off
Option Explicit On

Public Class StartTests
    ''' <summary>
    ''' Reads the settings XML under the INI folder of AppDir as text, so a test can rewrite it
    ''' before start-up and check what was saved back to it afterwards.
    ''' </summary>
    Private Shared Function SettingsFile() As String
        Return File.ReadAllText(Path.Combine(AppDir, "INI", "初期設定.xml"))
    End Function

    <Fact>
    Public Sub StartShowsHeaderStaffAndFixedSupplierFromDatabase()
        ResetData()
        Sql("INSERT INTO snamemf VALUES (1, 999, 70, '固定仕入先', 20, 0)")
        Prepare(Nothing)
        ' The two OK files are dated 31 and 29 days back, one on each side of a cutoff; the
        ' asserts expect start-up to delete the older one and keep the newer one.
        Dim oldOk = Path.Combine(Work, "OK", "OK_File_" & Format(Now.AddDays(-31), "yyyyMMdd") & ".csv")
        Dim newOk = Path.Combine(Work, "OK", "OK_File_" & Format(Now.AddDays(-29), "yyyyMMdd") & ".csv")
        File.WriteAllText(oldOk, "")
        File.WriteAllText(newOk, "")
        Dim form = Start()
        Assert.False(File.Exists(oldOk))
        Assert.True(File.Exists(newOk))
        Assert.Equal(New String() {"仕入ＣＳＶ取込処理", "H0391MH", "1", "1", "担当者１"},
                     {form.CntHP.mcntHP_NAME(0), form.CntHP.mcntHP_NAME(1), form.CntHP.mcntHP_NAME(4), form.CntHP.mcntHP_NAME(8), form.CntHP.mcntHP_NAME(9)})
        Assert.Equal("仕入先20", form.lblSiireNM.Text)
        Assert.Equal(2, gdtbTenpo.Rows.Count)
        Assert.Equal(2, gdtbTanto.Rows.Count)
        ' The expected path is ReadFile with the slash before SIIRE.CSV turned into a backslash.
        Assert.Equal(ReadFile.Replace("/SIIRE.CSV", "\SIIRE.CSV"), form.txtRead_File.Text)
        ' At start F1, F9, F10, F11 and the Shift keys are on; F3, F5 to F8 and F12 are off.
        Assert.Equal("1,9,10,11,13,17,21", String.Join(",", Enumerable.Range(1, 24).Where(Function(i) form.CntFP.mcntFPintF_FUNC(i))))
        ' Each test ends by pressing F1, and later checks of the saved settings run after this
        ' press.
        Press(form, 1)
    End Sub

    <Fact>
    Public Sub KeysAndClicksReachTheScreenOnlyWhenOnAndF3ResetsAfterARead()
        ResetData()
        Prepare(ReadTests.Header & "1,20261210,,5001,1,1,4901234567894,,1,3,150,100,300,1,0,0,0" & vbLf)
        Dim form = Start()
        Dim log = Path.Combine(Work, "LOG", "H0391MH.log")
        ' F12 is off at start, so this press should do nothing.
        Press(form, 12)
        Press(form, 10)
        Assert.Equal("1", form.OkCountLabel.Text)
        ' A second F10 after a finished read must not start anything: the log keeps a single
        ' read-start line and has no run-start line.
        Press(form, 10)
        Assert.Equal(1, File.ReadAllLines(log).Count(Function(l) l.Contains("読込処理開始")))
        Assert.DoesNotContain(File.ReadAllLines(log), Function(l) l.Contains("実行処理開始"))
        ' The F3 button is found by its caption, which begins with F3 and a line break, and
        ' DoEvents lets the click's queued work finish before the asserts.
        form.CntFP.Controls.OfType(Of Button).Single(Function(b) b.Text.StartsWith("F3" & vbCrLf)).PerformClick()
        Application.DoEvents()
        Assert.Equal("", form.OkCountLabel.Text)
        Assert.True(form.CntFP.mcntFPintF_FUNC(10))
        ' The reset lets go of the file, so it reads again.
        Dim answers = Answer(Sub(f) f.Close())
        Press(form, 10)
        answers.Stop()
        Assert.Equal("1", form.OkCountLabel.Text)
        Press(form, 1)
    End Sub

    <Fact>
    Public Sub UnknownStaffOpensPickerAndPasswordIsAskedForStaffWithOne()
        ResetData()
        Prepare(Nothing)
        ' The staff number 1 becomes 99 in the settings, and start-up then opens the staff picker.
        File.WriteAllText(Path.Combine(AppDir, "INI", "初期設定.xml"), SettingsFile().Replace("<Xml担当者>1</Xml担当者>", "<Xml担当者>99</Xml担当者>"))
        Dim seen As New List(Of String)
        ' Each window's type name is recorded. In the picker, the row whose first cell is 2 is
        ' selected and accepted. Any window other than the picker or the password box is simply
        ' closed.
        Dim answers = Answer(Sub(f)
                                 seen.Add(f.GetType().Name)
                                 If TypeOf f Is frmMASTER_GET.mfrmMASTER_GET Then
                                     Dim grid = f.Controls.OfType(Of DataGridView).Single()
                                     grid.CurrentCell = grid.Rows.Cast(Of DataGridViewRow).Single(Function(r) CLng(r.Cells(0).Value) = 2).Cells(0)
                                     CType(f.AcceptButton, Button).PerformClick()
                                 ElseIf TypeOf f Is frmPassWord.mfrmPassWord Then
                                     ' At the first password prompt, seen holds two names, so 1111
                                     ' is typed and refused. At the fifth window the count is 5,
                                     ' so 1234 is typed and accepted.
                                     f.Controls.OfType(Of TextBox).Single().Text = If(seen.Count = 2, "1111", "1234")
                                     CType(f.AcceptButton, Button).PerformClick()
                                 Else
                                     f.Close()
                                 End If
                             End Sub)
        Dim form = Start()
        answers.Stop()
        ' Picker, wrong password, its message, picker again, right password.
        Assert.Equal("mfrmMASTER_GET,mfrmPassWord,MessageBoxForm,mfrmMASTER_GET,mfrmPassWord", String.Join(",", seen))
        Assert.Equal("2", form.CntHP.mcntHP_NAME(8))
        Assert.Equal("担当者２", form.CntHP.mcntHP_NAME(9))
        Press(form, 1)
        ' The chosen staff code is saved padded to five digits, as 00002, together with level 5.
        Assert.Contains("<Xml担当者>00002</Xml担当者>", SettingsFile())
        Assert.Contains("<Xml担当Level>5</Xml担当Level>", SettingsFile())
    End Sub
End Class
