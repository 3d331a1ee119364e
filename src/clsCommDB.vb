Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Xml.Serialization
Imports Npgsql

Namespace clsCommDB

    ''' <summary>
    ''' 共通処理：初期設定ファイル、データベース接続、システム日付、ログ、メッセージ、CSV 読込／書出しダイアログ。
    ''' </summary>
    Public Class mclsCommDB

        ''' <summary>初期設定ファイル（INI\初期設定.xml）の内容。値はすべて文字列で持つ。</summary>
        Public Structure Xml初期設定Data
            ''' <summary>
            ''' The XmlSerializer maps each field to an XML element of the same name, so renaming a
            ''' field changes the expected file layout.
            ''' </summary>
            Dim Xml会社 As String
            Dim Xml店舗 As String
            Dim Xml名称 As String
            Dim Xml端末 As String
            Dim Xml端末名称 As String
            Dim Xml担当者 As String
            Dim Xml複数起動 As String
            ''' <summary>
            ''' Passed unchanged to NpgsqlConnection by pfcDBOpen, so it must hold a valid Npgsql
            ''' connection string.
            ''' </summary>
            Dim Xmlオラクル As String
            Dim XmlCSV_READ_PATH As String
            Dim XmlCSV_READ_PATHLast As String
            Dim XmlCSV_READ_Last As String
            Dim XmlCSV_WRITE_PATH As String
            Dim XmlCSV_WRITE_PATHLast As String
            Dim XmlCSV_WRITE_Last As String
            Dim XmlEXCEL_PATH As String
            Dim XmlPDF_PATH As String
            Dim XmlLOG_PATH As String
            Dim XmlLOG As String
            Dim Xml端末Level As String
            Dim Xml担当Level As String
            Dim XmlメンテMode As String
            Dim Xml実行チェック As String
            Dim XmlSuperPassWord As String
            Dim XmlPrintNo As String
            Dim Xml検索 As String
            Dim Xml処理店舗 As String
            Dim Xmlプリンター As String
            Dim Xml週開始曜日 As String
            Dim Xml下代表示 As String
            Dim XmlTotalPage As String
        End Structure

        ''' <summary>
        ''' Base folder; mstrIniFile resolves to mstrPATH\INI\初期設定.xml, so this must be set before
        ''' pfc共通開始 or psb共通終了.
        ''' </summary>
        Public mstrPATH As String
        Public Xml初期設定 As Xml初期設定Data
        ''' <summary>
        ''' Opened by pfcDBOpen; pfcGetSysdate and FncGET_MSG query through it and need that call to
        ''' have succeeded first.
        ''' </summary>
        Public mcnnMate As NpgsqlConnection
        Public gintSYS_TYPE As Integer
        Public mstrSYSTEM_DIR As String = ""

        Public mintSYSDATE As Integer
        ''' <summary>
        ''' Server time packed as an HHmmss integer; for example, 14:05:09 becomes 140509.
        ''' </summary>
        Public mintSYSDATE_Time As Integer
        Public mstrMsg_1 As String

        'CSV読込ダイアログ
        Public mstrCSV_Read_Title As String
        Public mstrCSV_Read_Path As String
        Public mstrCSV_Read_File_Name As String
        Public mstrCSV_Read_Name As String
        Public mintCSV_Read_Status As Integer

        'CSV書出しダイアログ
        Public mstrCSV_Write_Title As String
        Public mstrCSV_Write_Path As String
        Public mstrCSV_Write_Name As String
        Public mstrCSV_Write_Filter As String
        Public mstrCSV_Write_Filter_Chk As String
        Public mstrCSV_Write_File_Name As String
        Public mintCSV_Write_Status As Integer

        ''' <summary>
        ''' The same serializer reads and writes the file, so both directions always use the layout
        ''' of Xml初期設定Data.
        ''' </summary>
        Private mserIni As New XmlSerializer(GetType(Xml初期設定Data))

        Private ReadOnly Property mstrIniFile As String
            Get
                Return Path.Combine(mstrPATH, "INI", "初期設定.xml")
            End Get
        End Property

        ''' <summary>初期設定ファイルを読み込む。読めないときは False。</summary>
        Public Function pfc共通開始() As Boolean
            ' Any failure (missing folder or file, malformed XML) returns False and leaves Xml初期設定
            ' as it was.
            Try
                Using objStream As New FileStream(mstrIniFile, FileMode.Open, FileAccess.Read)
                    Xml初期設定 = DirectCast(mserIni.Deserialize(objStream), Xml初期設定Data)
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>初期設定の内容を初期設定ファイルへ書き戻す。</summary>
        Public Sub psb共通終了()
            ' FileMode.Create truncates an existing file, so the whole structure is rewritten.
            ' Exceptions are not caught here and reach the caller.
            Using objStream As New FileStream(mstrIniFile, FileMode.Create, FileAccess.Write)
                mserIni.Serialize(objStream, Xml初期設定)
            End Using
        End Sub

        ''' <summary>初期設定の接続文字列（Xmlオラクル）でデータベースを開く。</summary>
        Public Function pfcDBOpen() As Boolean
            Try
                mcnnMate = New NpgsqlConnection(Xml初期設定.Xmlオラクル)
                mcnnMate.Open()
                Return True
            Catch ex As Exception
                ' Open failures, such as a bad connection string or an unreachable server, are
                ' written to the log configured in the ini data and reported as False.
                psbログ出力ERR_LOG(gstrPGMID, "データベース接続エラー", ex)
                Return False
            End Try
        End Function

        ''' <summary>データベースサーバーの日付（yyyyMMdd）と時刻（HHmmss）を取得する。</summary>
        Public Sub pfcGetSysdate()
            ' Both numbers come from the server clock in one statement, so date and time agree
            ' with each other and do not depend on the client clock.
            Dim dtbDate As DataTable = fncSelect(mcnnMate, "SELECT to_char(now(), 'YYYYMMDD')::integer, to_char(now(), 'HH24MISS')::integer")
            ' Nothing is caught here, so a closed or missing connection raises to the caller.
            mintSYSDATE = CInt(dtbDate.Rows(0)(0))
            mintSYSDATE_Time = CInt(dtbDate.Rows(0)(1))
        End Sub

        ''' <summary>メッセージ intFrom～intTo を読み、最初のものを mstrMsg_1 に入れる。</summary>
        Public Function FncGET_MSG(ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
            ' Rows are ordered by msgno, so mstrMsg_1 gets the lowest-numbered message in the
            ' range; any later rows are read but not used. Example: (100, 105) with messages 102
            ' and 104 stored gives the text of 102.
            Dim dtbMsg As DataTable = fncSelect(mcnnMate, "SELECT msg FROM msgmf WHERE msgno BETWEEN @p0 AND @p1 ORDER BY msgno", intFrom, intTo)
            ' When no message is in range, mstrMsg_1 keeps its previous text.
            If dtbMsg.Rows.Count = 0 Then Return False
            mstrMsg_1 = CStr(dtbMsg.Rows(0)(0))
            Return True
        End Function

        Public Sub psbログ出力(ByVal strMsg As String)
            ' A normal line is timestamp, program id, message; it has no ERR field.
            subLog_Write(gstrPGMID & "," & strMsg)
        End Sub

        Public Sub psbログ出力ERR_LOG(ByVal strPGMID As String, ByVal strMsg As String, Optional ByVal ex As Exception = Nothing)
            ' Error lines add an ERR field and, when an exception is given, its message as the
            ' last field.
            subLog_Write(strPGMID & ",ERR," & strMsg & If(ex Is Nothing, "", "," & ex.Message))
        End Sub

        ' ログフォルダ（XmlLOG_PATH）のログファイル（XmlLOG）へ１行追記する。
        Private Sub subLog_Write(ByVal strLine As String)
            Try
                ' CreateDirectory does nothing if the folder already exists; any failure in this
                ' method is swallowed, so logging never stops the caller.
                Directory.CreateDirectory(Xml初期設定.XmlLOG_PATH)
                ' The timestamp uses the client's local clock, not the server time from
                ' pfcGetSysdate.
                File.AppendAllText(Path.Combine(Xml初期設定.XmlLOG_PATH, Xml初期設定.XmlLOG), Format(Now, "yyyy/MM/dd HH:mm:ss") & "," & strLine & vbCrLf)
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' 読込ファイルを選ぶ。mintCSV_Read_Status 0:選択 1:キャンセル 2:ファイルなし 3:エラー
        ''' </summary>
        Public Sub pfcCSV_READ_Main()
            Try
                Using dlgOpen As New OpenFileDialog
                    dlgOpen.Title = mstrCSV_Read_Title
                    dlgOpen.InitialDirectory = mstrCSV_Read_Path
                    dlgOpen.FileName = mstrCSV_Read_File_Name
                    ' 大文字・小文字を区別するファイルシステムでも両方を一覧する。
                    dlgOpen.Filter = "CSVファイル(" & mstrCSV_Read_Name & ")|" & mstrCSV_Read_Name & ";" & LCase(mstrCSV_Read_Name) & "|すべてのファイル(*.*)|*.*"
                    If dlgOpen.ShowDialog() <> DialogResult.OK Then
                        mintCSV_Read_Status = 1
                    ElseIf Not File.Exists(dlgOpen.FileName) Then
                        mintCSV_Read_Status = 2
                    Else
                        mstrCSV_Read_File_Name = dlgOpen.FileName
                        ' Saving the folder makes the next call open the dialog where the user
                        ' last picked a file.
                        mstrCSV_Read_Path = Path.GetDirectoryName(dlgOpen.FileName)
                        mintCSV_Read_Status = 0
                    End If
                End Using
            Catch ex As Exception
                psbログ出力ERR_LOG(gstrPGMID, "読込ファイル選択エラー", ex)
                ' Any exception is logged and gives status 3; the file name and path fields stay
                ' unchanged.
                mintCSV_Read_Status = 3
            End Try
        End Sub

        ''' <summary>
        ''' 書出しファイルを選ぶ。mintCSV_Write_Status 0:選択 1:キャンセル 2:拡張子違い 3:エラー
        ''' </summary>
        Public Sub pfcCSV_Write_Main()
            Try
                Using dlgSave As New SaveFileDialog
                    dlgSave.Title = mstrCSV_Write_Title
                    dlgSave.InitialDirectory = mstrCSV_Write_Path
                    dlgSave.FileName = mstrCSV_Write_Name
                    ' This must be a valid dialog filter ("text|pattern" pairs); an invalid one
                    ' throws and ends in status 3.
                    dlgSave.Filter = mstrCSV_Write_Filter
                    If dlgSave.ShowDialog() <> DialogResult.OK Then
                        mintCSV_Write_Status = 1
                    ElseIf UCase(Path.GetExtension(dlgSave.FileName)) <> UCase(mstrCSV_Write_Filter_Chk) Then
                        mintCSV_Write_Status = 2
                    Else
                        mstrCSV_Write_File_Name = dlgSave.FileName
                        mstrCSV_Write_Path = Path.GetDirectoryName(dlgSave.FileName)
                        mintCSV_Write_Status = 0
                    End If
                End Using
            Catch ex As Exception
                psbログ出力ERR_LOG(gstrPGMID, "書出しファイル選択エラー", ex)
                mintCSV_Write_Status = 3
            End Try
        End Sub

        ''' <summary>mstrCSV_Write_File_Name へ１行書く（blnAppend False で新規）。</summary>
        Public Function pfcCSV_Write_Item(ByVal strPGMID As String, ByVal blnAppend As Boolean, ByVal strData As String) As Boolean
            Try
                ' Each call opens, writes one line with a line break and closes the file. The
                ' first call with blnAppend False truncates; later calls should pass True.
                Using objWriter As New StreamWriter(mstrCSV_Write_File_Name, blnAppend, System.Text.Encoding.Default)
                    objWriter.WriteLine(strData)
                End Using
                Return True
            Catch ex As Exception
                ' The failure is logged under the caller's program id, not gstrPGMID.
                psbログ出力ERR_LOG(strPGMID, "書込みエラー " & mstrCSV_Write_File_Name, ex)
                Return False
            End Try
        End Function

        ''' <summary>SELECT を実行し、結果を新しい表で返す。値は @p0, @p1… で渡す。</summary>
        Friend Shared Function fncSelect(ByVal cnn As NpgsqlConnection, ByVal strSQL As String, ByVal ParamArray objParam() As Object) As DataTable
            ' A fresh table for each call, so results from earlier queries never mix in.
            Return fncFill(New DataTable, cnn, strSQL, objParam)
        End Function

        Friend Shared Function fncFill(ByVal dtbData As DataTable, ByVal cnn As NpgsqlConnection, ByVal strSQL As String, ByVal ParamArray objParam() As Object) As DataTable
            Using cmd As New NpgsqlCommand(strSQL, cnn)
                For I As Integer = 0 To objParam.Length - 1
                    cmd.Parameters.AddWithValue("p" & I, objParam(I))
                Next
                Using adp As New NpgsqlDataAdapter(cmd)
                    adp.Fill(dtbData)
                End Using
            End Using
            Return dtbData
        End Function

    End Class

End Namespace
