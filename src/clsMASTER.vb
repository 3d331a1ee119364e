Option Strict Off
Option Explicit On

Imports Npgsql

Namespace clsMASTER

    ''' <summary>マスタークラス共通：接続、共通処理、会社コードと SELECT。</summary>
    Public MustInherit Class mclsMASTER
        ''' <summary>
        ''' Must be set by the caller before any query; every read in the derived classes runs on
        ''' this connection.
        ''' </summary>
        Public mcnnMate As NpgsqlConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mintKAISYA As Integer

        ''' <summary>SELECT の１行目（なければ Nothing）。</summary>
        Protected Function fncRow(ByVal strSQL As String, ByVal ParamArray objParam() As Object) As DataRow
            ' The whole result is filled, but only the first row is returned; further matches are
            ' ignored.
            Dim dtbData As DataTable = clsCommDB.mclsCommDB.fncSelect(mcnnMate, strSQL, objParam)
            If dtbData.Rows.Count = 0 Then Return Nothing
            Return dtbData.Rows(0)
        End Function

        ''' <summary>会社のマスターを dtbData（キー列は呼び出し側で追加済み）に読み込む。</summary>
        Protected Function fncTable(ByVal dtbData As DataTable, ByVal strSQL As String) As Boolean
            ' mintKAISYA is the only parameter bound, so SQL passed here may use @p0 (the company)
            ' and no other parameter. The result is always True; database errors surface as
            ' exceptions.
            clsCommDB.mclsCommDB.fncFill(dtbData, mcnnMate, strSQL, mintKAISYA)
            Return True
        End Function
    End Class

End Namespace

Namespace clsTENPO
    Public Class mclsTENPO
        Inherits clsMASTER.mclsMASTER
        Public Function fncSQL_DataTable_Index_Get(ByVal dtbData As DataTable) As Boolean
            ' The aliases are quoted because PostgreSQL folds unquoted names to lower case; the
            ' quotes keep "CD" and "NAME" so Fill maps rows into the caller's columns of those
            ' names.
            Return fncTable(dtbData, "SELECT cd AS ""CD"", name AS ""NAME"" FROM tenpomf WHERE kaisya = @p0 ORDER BY cd")
        End Function
    End Class
End Namespace

Namespace clsMAKER
    Public Class mclsMAKER
        Inherits clsMASTER.mclsMASTER
        Public Function fncSQL_DataTable_Index_Get(ByVal dtbData As DataTable) As Boolean
            ' Same list shape as the store list, so the same pre-built table columns (CD, NAME)
            ' fit.
            Return fncTable(dtbData, "SELECT cd AS ""CD"", name AS ""NAME"" FROM makermf WHERE kaisya = @p0 ORDER BY cd")
        End Function
    End Class
End Namespace

Namespace clsCLASS
    Public Class mclsCLASS
        Inherits clsMASTER.mclsMASTER
        Public Function fncSQL_DataTable_Index_Get(ByVal dtbData As DataTable) As Boolean
            Return fncTable(dtbData, "SELECT cd AS ""CD"", name AS ""NAME"" FROM classmf WHERE kaisya = @p0 ORDER BY cd")
        End Function
    End Class
End Namespace

Namespace clsHINBAN
    Public Class mclsHINBAN
        Inherits clsMASTER.mclsMASTER
        Public Function fncSQL_DataTable_Index_Get(ByVal dtbData As DataTable) As Boolean
            ' Two key columns, MAKER and HINBAN, ordered by maker first; the caller's table must
            ' provide both columns.
            Return fncTable(dtbData, "SELECT maker AS ""MAKER"", hinban AS ""HINBAN"", name AS ""NAME"" FROM hinbanmf WHERE kaisya = @p0 ORDER BY maker, hinban")
        End Function
    End Class
End Namespace

Namespace clsTANTO
    Public Class mclsTANTO
        Inherits clsMASTER.mclsMASTER
        ''' <summary>
        ''' Input key for fncTANTO_Check; the three fields that follow are its outputs.
        ''' </summary>
        Public mlngCD As Long
        Public mstrTANTO_Name As String
        Public mintPassWord As Integer
        Public mintLevel As Integer

        Public Function fncSQL_DataTable_Index_Get(ByVal dtbData As DataTable) As Boolean
            Return fncTable(dtbData, "SELECT cd AS ""CD"", name AS ""NAME"" FROM tantomf WHERE kaisya = @p0 ORDER BY cd")
        End Function

        ''' <summary>担当者 mlngCD を探し、名称・パスワード・レベルを返す。</summary>
        Public Function fncTANTO_Check() As Boolean
            Dim drwData As DataRow = fncRow("SELECT name, password, level FROM tantomf WHERE kaisya = @p0 AND cd = @p1", mintKAISYA, mlngCD)
            ' When no staff row matches, the name, password and level keep their previous values.
            If drwData Is Nothing Then Return False
            mstrTANTO_Name = CStr(drwData("name"))
            ' The password column is converted with CInt, so a non-numeric value throws here.
            mintPassWord = CInt(drwData("password"))
            mintLevel = CInt(drwData("level"))
            Return True
        End Function
    End Class
End Namespace

Namespace clsSNAME
    Public Class mclsSNAME
        Inherits clsMASTER.mclsMASTER
        Public Structure udtSNAME
            Dim mintKAISYA As Integer
            Dim mintMAIN As Integer
            Dim mlngSUB As Long
            Dim mdecVALUE1 As Decimal
            Dim mdecVALUE2 As Decimal
        End Structure
        ''' <summary>
        ''' One element; index 0 carries both the key and the values read.
        ''' </summary>
        Public mudtSNAME(0) As udtSNAME

        Public Function fncSQL_DataTable_Index_Get(ByVal dtbData As DataTable) As Boolean
            ' The quoted aliases keep the mixed-case names Main and Sub in the result columns.
            Return fncTable(dtbData, "SELECT main AS ""Main"", sub AS ""Sub"", name AS ""NAME"" FROM snamemf WHERE kaisya = @p0 ORDER BY main, sub")
        End Function

        ''' <summary>mudtSNAME(0) のキー（会社、Main、Sub）で値１、値２を読む。</summary>
        Public Function fncその他名_get() As Boolean
            With mudtSNAME(0)
                ' mlngSUB is a Long but is converted with CInt before binding, so a value beyond
                ' Integer range, such as 3000000000, throws OverflowException.
                Dim drwData As DataRow = fncRow("SELECT value1, value2 FROM snamemf WHERE kaisya = @p0 AND main = @p1 AND sub = @p2", .mintKAISYA, .mintMAIN, CInt(.mlngSUB))
                If drwData Is Nothing Then Return False
                .mdecVALUE1 = CDec(drwData("value1"))
                .mdecVALUE2 = CDec(drwData("value2"))
            End With
            Return True
        End Function
    End Class
End Namespace

Namespace clsSYSTM
    Public Class mclsSYSTM
        Inherits clsMASTER.mclsMASTER
        Public Structure udtSYSTM
            Dim mintKAISYA As Integer
            Dim mintSIRLOCK As Integer
            Dim mintHASU As Integer
            Dim mintSIDENGYO As Integer
        End Structure
        Public mudtSYSTM(0) As udtSYSTM

        Public Sub subシステム_Clear_All()
            ' This resets mintKAISYA too, so it must be set again before fncシステム_get.
            mudtSYSTM(0) = New udtSYSTM
        End Sub

        Public Function fncシステム_get() As Boolean
            With mudtSYSTM(0)
                ' Keyed by company only; the first matching row is read.
                Dim drwData As DataRow = fncRow("SELECT sirlock, hasu, sidengyo FROM systmmf WHERE kaisya = @p0", .mintKAISYA)
                If drwData Is Nothing Then Return False
                .mintSIRLOCK = CInt(drwData("sirlock"))
                .mintHASU = CInt(drwData("hasu"))
                .mintSIDENGYO = CInt(drwData("sidengyo"))
            End With
            Return True
        End Function
    End Class
End Namespace

Namespace clsTAXMF
    Public Class mclsTAXMF
        Inherits clsMASTER.mclsMASTER
        ''' <summary>
        ''' Input key for fncTAXMF_Check; the change date and the two rates are its outputs.
        ''' </summary>
        Public mintCD As Integer
        Public mintZDATE As Integer
        Public mdecRITU1 As Decimal
        Public mdecRITU2 As Decimal

        ''' <summary>消費税マスター mintCD の変更日と新旧税率を読む。</summary>
        Public Function fncTAXMF_Check() As Boolean
            ' The company comes from the inherited mintKAISYA.
            Dim drwData As DataRow = fncRow("SELECT zdate, ritu1, ritu2 FROM taxmf WHERE kaisya = @p0 AND cd = @p1", mintKAISYA, mintCD)
            If drwData Is Nothing Then Return False
            mintZDATE = CInt(drwData("zdate"))
            mdecRITU1 = CDec(drwData("ritu1"))
            mdecRITU2 = CDec(drwData("ritu2"))
            Return True
        End Function
    End Class
End Namespace

Namespace clsSIIRE
    Public Class mclsSIIRE
        Inherits clsMASTER.mclsMASTER
        Public Structure udtSIIRE
            Dim mintKAISYA As Integer
            Dim mintCD As Integer
            Dim mintCYOUAI As Integer
            Dim mintSOUGAKU As Integer
        End Structure
        Public mudtSIIRE(0) As udtSIIRE
        ''' <summary>
        ''' Used only by fncSIIRE_Check, separately from the key in mudtSIIRE(0) that fnc仕入先_get
        ''' reads; the two lookups share no state.
        ''' </summary>
        Public mintCD As Integer
        Public mstrSIIRE_Name As String

        Public Function fncSQL_DataTable_Index_Get(ByVal dtbData As DataTable) As Boolean
            Return fncTable(dtbData, "SELECT cd AS ""CD"", name AS ""NAME"" FROM siiremf WHERE kaisya = @p0 ORDER BY cd")
        End Function

        Public Function fncSIIRE_Check() As Boolean
            Dim drwData As DataRow = fncRow("SELECT name FROM siiremf WHERE kaisya = @p0 AND cd = @p1", mintKAISYA, mintCD)
            If drwData Is Nothing Then Return False
            mstrSIIRE_Name = CStr(drwData("name"))
            Return True
        End Function

        Public Sub sub_Clear_All()
            mudtSIIRE(0) = New udtSIIRE
        End Sub

        ''' <summary>mudtSIIRE(0) のキーで帳合先と総額区分を読む。</summary>
        Public Function fnc仕入先_get() As Boolean
            With mudtSIIRE(0)
                ' The company here comes from the structure's mintKAISYA, not from the inherited
                ' field.
                Dim drwData As DataRow = fncRow("SELECT cyouai, sougaku FROM siiremf WHERE kaisya = @p0 AND cd = @p1", .mintKAISYA, .mintCD)
                If drwData Is Nothing Then Return False
                .mintCYOUAI = CInt(drwData("cyouai"))
                .mintSOUGAKU = CInt(drwData("sougaku"))
            End With
            Return True
        End Function
    End Class
End Namespace

Namespace clsBUMON
    Public Class mclsBUMON
        Inherits clsMASTER.mclsMASTER
        Public Structure udtBUMON
            Dim mintKAISYA As Integer
            Dim mintCD As Integer
            Dim mintSIRTAX As Integer
            Dim mintTAXNO As Integer
        End Structure
        Public mudtBUMON(0) As udtBUMON

        Public Function fncSQL_DataTable_Index_Get(ByVal dtbData As DataTable) As Boolean
            Return fncTable(dtbData, "SELECT cd AS ""CD"", name AS ""NAME"" FROM bumonmf WHERE kaisya = @p0 ORDER BY cd")
        End Function

        Public Sub sub部門_Clear_All()
            ' This clears the key as well, so mintKAISYA and mintCD must be set before fnc部門_get.
            mudtBUMON(0) = New udtBUMON
        End Sub

        ''' <summary>mudtBUMON(0) のキーで仕入課税区分と消費税マスターNOを読む。</summary>
        Public Function fnc部門_get() As Boolean
            With mudtBUMON(0)
                ' Keyed by the structure's own company and code; if no row matches, the previous
                ' values stay.
                Dim drwData As DataRow = fncRow("SELECT sirtax, taxno FROM bumonmf WHERE kaisya = @p0 AND cd = @p1", .mintKAISYA, .mintCD)
                If drwData Is Nothing Then Return False
                .mintSIRTAX = CInt(drwData("sirtax"))
                .mintTAXNO = CInt(drwData("taxno"))
            End With
            Return True
        End Function
    End Class
End Namespace
