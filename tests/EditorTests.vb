Option Strict Off
Option Explicit On

''' <summary>
''' Checks that a column change made in the definition editor reaches the definition file and
''' gudt項目Data only when saved; closing leaves both as they were.
''' </summary>
Public Class EditorTests
    ''' <summary>Shift+F9, the quantity row changed to column 18, then the given button of the editor.</summary>
    Private Shared Sub EditQuantityColumn(ByVal form As CsvImportForm, ByVal button As String)
        Dim answers = Answer(Sub(f)
                                 Dim grid = f.Controls.OfType(Of DataGridView).Single()
                                 Dim row = grid.Rows.Cast(Of DataGridViewRow).Single(Function(r) CStr(r.Cells(0).Value) = "Xml数量")
                                 ' Changes the column part of the Xml数量 row from 010 to 018, which
                                 ' is read back below as intColam 10 or 18.
                                 row.Cells(1).Value = Replace(CStr(row.Cells(1).Value), ",0001,010,", ",0001,018,")
                                 f.Controls.OfType(Of Button).Single(Function(b) b.Text = button).PerformClick()
                             End Sub)
        ' Press 21 is Shift+F9. The answer timer must already be running, because the editor is
        ' modal and only the timer's click lets Press return.
        Press(form, 21)
        answers.Stop()
    End Sub

    <Fact>
    Public Sub SavedRowReachesTheFileAndTheFieldMapOnlyWhenSaved()
        ResetData()
        Prepare(Nothing)
        Dim form = Start()
        Dim definition = Path.Combine(AppDir, "INI", "H0391MH_仕入CSV取込.xml")
        Dim before = File.ReadAllText(definition, form.Shift_JIS)
        EditQuantityColumn(form, "閉じる")
        Assert.Equal(10, gudt項目Data(20).intColam)
        Assert.Equal(before, File.ReadAllText(definition, form.Shift_JIS))
        EditQuantityColumn(form, "保存")
        Assert.Equal(18, gudt項目Data(20).intColam)
        Assert.Contains("数量,0001,018,", File.ReadAllText(definition, form.Shift_JIS))
        Press(form, 1)
    End Sub
End Class
