Option Strict Off
Option Explicit On

Imports System.Reflection
Imports System.Xml.Serialization
Imports System.Text.RegularExpressions
Imports Npgsql

''' <summary>
''' Runs the real CsvImportForm in this process against the test database csvimport_test, with the
''' settings file, the definition and the folders of one test run.
''' </summary>
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Host
    Public ReadOnly AppDir As String = AppDomain.CurrentDomain.BaseDirectory
    Public ReadOnly Work As String = Path.Combine(Path.GetTempPath(), "CsvImportTests")
    Public Const ConnStr As String = "Host=localhost;Port=5432;Database=csvimport_test;Username=csvimport;Password=csvimport"
    Public ReadOnly ReadFile As String = Path.Combine(Work, "READ", "SIIRE.CSV")
    Public ReadOnly NgFile As String = Path.Combine(Work, "NG", "NG_File.csv")
    Public ReadOnly OkFile As String = Path.Combine(Work, "OK", "OK_File_" & Format(Now, "yyyyMMdd") & ".csv")

    Public Sub Sql(ByVal ParamArray statements() As String)
        Using cnn As New NpgsqlConnection(ConnStr)
            cnn.Open()
            For Each s In statements
                Using cmd As New NpgsqlCommand(s, cnn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    Public Function Scalar(ByVal s As String) As Object
        Using cnn As New NpgsqlConnection(ConnStr)
            cnn.Open()
            Using cmd As New NpgsqlCommand(s, cnn)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Masters of company 1: stores 1, 2; staff 1 and 2 (password 1234); suppliers 10 (prices without tax)
    ''' and 20 (prices with tax, closing supplier 21); department 1 on tax number 1 (8 %, 10 % from
    ''' 2026-10-01); product 4901234567894 of store 0 (cost 100, price 150). Lock date 2026-11-30.
    ''' </summary>
    Public Sub ResetData()
        Sql("TRUNCATE systmmf, snamemf, tenpomf, makermf, classmf, hinbanmf, tantomf, siiremf, bumonmf, taxmf, syohnmf, sitzt, sitzm",
            "INSERT INTO systmmf VALUES (1, 20261130, 0, 0)",
            "INSERT INTO tenpomf VALUES (1, 1, '本店'), (1, 2, '支店')",
            "INSERT INTO tantomf VALUES (1, 1, '担当者１', 0, 9), (1, 2, '担当者２', 1234, 5)",
            "INSERT INTO siiremf VALUES (1, 10, '仕入先10', 11, 0), (1, 20, '仕入先20', 21, 1)",
            "INSERT INTO bumonmf VALUES (1, 1, '部門１', 0, 1)",
            "INSERT INTO taxmf VALUES (1, 1, 20261001, 8, 10)",
            "INSERT INTO syohnmf (kaisya, tenpo, cd, name, siire, bumon, dkin, dkins, ukin, ukins) VALUES (1, 0, 4901234567894, '商品', 10, 1, 100, 110, 150, 165)")
    End Sub

    ''' <summary>Writes the settings file, the program's default definition with this run's folders, and the CSV.</summary>
    Public Sub Prepare(ByVal csv As String, Optional ByVal editDefinition As Func(Of CsvImportForm.XmlData, CsvImportForm.XmlData) = Nothing)
        If Directory.Exists(Work) Then Directory.Delete(Work, True)
        For Each d In {"READ", "OK", "NG", "CSV", "LOG"}
            Directory.CreateDirectory(Path.Combine(Work, d))
        Next
        Dim ini = File.ReadAllText(Path.Combine(AppDir, "INI", "初期設定.xml"))
        ini = Regex.Replace(ini, "<Xmlオラクル>.*</Xmlオラクル>", "<Xmlオラクル>" & ConnStr & "</Xmlオラクル>")
        ini = Regex.Replace(ini, "<Xml担当者>.*</Xml担当者>", "<Xml担当者>1</Xml担当者>")
        ini = Regex.Replace(ini, "/tmp/Mate/(READ_FILE|CSV|LOG)", Function(m) Path.Combine(Work, If(m.Groups(1).Value = "READ_FILE", "READ", m.Groups(1).Value)))
        File.WriteAllText(Path.Combine(AppDir, "INI", "初期設定.xml"), ini)

        Dim form As New CsvImportForm
        form.mstrXml画面定義_File = Path.Combine(Work, "default.xml")
        Invoke(form, "subXML_NoFile")
        Dim def = form.mXml画面定義
        def.Xml読込ファイル = Path.Combine(Work, "READ") & ",SIIRE.CSV,0000,000,00000,000,0000,0000,0000,"
        def.Xml正常ファイル = Path.Combine(Work, "OK") & ",OK_File,0030,000,00000,000,0000,0000,0000,"
        def.Xmlエラーファイル = Path.Combine(Work, "NG") & ",NG_File,0000,000,00000,000,0000,0000,0000,"
        If editDefinition IsNot Nothing Then def = editDefinition(def)
        Using sw As New StreamWriter(Path.Combine(AppDir, "INI", "H0391MH_仕入CSV取込.xml"), False, form.Shift_JIS)
            form.serializer.Serialize(sw, def)
        End Using
        form.Dispose()
        If csv IsNot Nothing Then File.WriteAllText(ReadFile, csv)
    End Sub

    ''' <summary>Gives the program fresh shared objects, as a new process would have, and shows the form.</summary>
    Public Function Start() As CsvImportForm
        For Each f In GetType(Globals).GetFields(BindingFlags.Public Or BindingFlags.Static)
            If f.FieldType.IsClass AndAlso f.FieldType.GetConstructor(Type.EmptyTypes) IsNot Nothing Then
                f.SetValue(Nothing, Activator.CreateInstance(f.FieldType))
            End If
        Next
        gblnAutoRun = False
        Dim form As New CsvImportForm
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>Presses function key n (1..12; 13..24 with Shift) as the keyboard does.</summary>
    Public Sub Press(ByVal form As CsvImportForm, ByVal n As Integer)
        If n > 12 Then form.CntFP.cntsubFP_Disp(2)
        form.CntFP.cntFkey_Down_Chk(If(n > 12, n - 12, n))
        If n > 12 AndAlso Not form.IsDisposed Then form.CntFP.cntsubFP_Disp(1)
        Application.DoEvents()
    End Sub

    Public Function Invoke(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, args.Select(Function(a) a.GetType()).ToArray(), Nothing).Invoke(target, args)
    End Function

    ''' <summary>
    ''' While the returned timer runs, each modal window the program opens is handed to answer
    ''' (with the titles and texts seen), so no dialog blocks the test.
    ''' </summary>
    Public Function Answer(ByVal reply As Action(Of Form)) As Timer
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                   If f.Modal Then reply(f)
                               Next
                           End Sub
        t.Start()
        Return t
    End Function
End Module
