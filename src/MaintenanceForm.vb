' Builds a SharedData folder from a set of per-class backup zip archives. The form checks the
' backup and output folders, can empty an existing SharedData, and then starts a BackgroundWorker
' whose DoWork does all the file and database work. DoWork copies template databases and extracts
' each archive's CResult_IO.sdf as a numbered CResult_NNN.sdf, together with its report and image
' files. A second pass over those files rewrites teacher codes and copies rows between them,
' AResult.sdf and ConstMaster.sdf through SQL Server Compact connections. Progress goes to
' ProgressChanged, and RunWorkerCompleted reports success or logs the error and removes the partly
' built .sdf files.
Imports System.Data.SqlServerCe
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports System.Text.RegularExpressions

Public Class MaintenanceForm

    Const APP_TITLE As String = "SMILE PLUS 前年度データ集約ツール"
    Const DB_PASSWORD As String = "YOUR_DB_PASSWORD"
    ''' <summary>
    ''' Regex.IsMatch tests this against the full file path and the pattern is not anchored, so a
    ''' match anywhere in the path counts. It needs four digits and 年, one character then 年, any
    ''' text ending in 組, any text, and a 14-digit stamp before .zip.
    ''' </summary>
    Const REGEXP_BACKUP_FILE1 As String = "\d{4}年_.年.*組_.*_\d{14}\.zip"
    ''' <summary>
    ''' Second accepted name form: the same year, grade and class parts, any text, then 学級データ with
    ''' eight digits and .zip. CheckFolderPath and DoWork both accept a file that matches either
    ''' pattern.
    ''' </summary>
    Const REGEXP_BACKUP_FILE2 As String = "\d{4}年_.年.*組_.*_学級データ\d{8}\.zip"
    Const OUTPUT_FOLDER_NAME As String = "SharedData"
    Const AYUMI_FOLDER_NAME As String = "Ayumi"
    Const REPORTS_FOLDER_NAME As String = "Reports"
    Const IMAGE_FOLDER_NAME As String = "AyumiImage"
    Const ARESULT_SDF_FILE As String = "AResult.sdf"
    Const CONST_SDF_FILE As String = "ConstMaster.sdf"
    Const EMPTY_CRESULT_SDF_FILE As String = "CResult.sdf"
    Const MANAGER_SDF_FILE As String = "Manager.sdf"
    ''' <summary>
    ''' DoWork compares TARGET_NENDO with the first underscore-separated part of each backup name,
    ''' and any other value aborts the run. SMILE_NENDO only feeds the error text shown in that
    ''' case.
    ''' </summary>
    Const SMILE_NENDO As String = "2023"
    Const TARGET_NENDO As String = "2023年"
    ''' <summary>
    ''' Used for the final UPDATE of the version row in AResult.sdf; the version SELECT in DoWork
    ''' and the filter in InsertET_TBL_0001 spell the same key as a literal.
    ''' </summary>
    Const VERSION_KEY As String = "ST1990D02001.Version_DB"

    ''' <summary>
    ''' Backup folder, set by CheckFolderPath and read by DoWork to list the archives.
    ''' </summary>
    Dim _dbDirPath As String = ""
    ''' <summary>
    ''' SharedData folder under the output or backup folder, set by CheckFolderPath; every database,
    ''' log and extracted file of a run goes here.
    ''' </summary>
    Dim _dbOutputPath As String = ""
    ''' <summary>
    ''' Stamped before an existing SharedData is emptied and again at the start of DoWork, and
    ''' shared by the CreateInfo log and the Error file of the same run.
    ''' </summary>
    Dim _execDateStr As String = ""
    ''' <summary>
    ''' Cleared before each run and set in DoWork just before a known failure is thrown;
    ''' RunWorkerCompleted shows it instead of the generic message when it is not empty.
    ''' </summary>
    Dim _errorMessage As String = ""


    Private Sub BtnBackupFolderSelector_Click(sender As Object, e As EventArgs) Handles BtnBackupFolderSelector.Click
        Dim folderDialog As New FolderSelectDialog With {
            .Title = "フォルダを指定してください。"
        }

        If folderDialog.ShowDialog() = DialogResult.OK Then
            TxtBackupFolderPath.Text = folderDialog.Path
        End If

    End Sub

    Private Sub BtnOutputFolderSelector_Click(sender As Object, e As EventArgs) Handles BtnOutputFolderSelector.Click
        Dim folderDialog As New FolderSelectDialog With {
            .Title = "フォルダを指定してください。"
        }

        If folderDialog.ShowDialog() = DialogResult.OK Then
            TxtOutputFolderPath.Text = folderDialog.Path
        End If
    End Sub

    ''' <summary>
    ''' Validates the paths, asks for confirmation, asks again when SharedData already exists, and
    ''' empties that folder before the worker starts, so CResult files left by an earlier run cannot
    ''' mix with new ones. Every early exit happens before any control is disabled, so the form
    ''' stays usable.
    ''' </summary>
    Private Sub BtnExecute_Click(sender As Object, e As EventArgs) Handles BtnExecute.Click

        'パス確認
        If Not CheckFolderPath() Then
            Exit Sub
        End If

        If MessageBox.Show(
            "対象フォルダのバックアップファイルを元にSharedDataを作成します。" + Environment.NewLine + "よろしいですか？",
            APP_TITLE,
            MessageBoxButtons.YesNo,
            MessageBoxIcon.Information,
            MessageBoxDefaultButton.Button2
            ) = DialogResult.No Then

            Exit Sub
        End If

        If Directory.Exists(_dbOutputPath) Then
            If MessageBox.Show(
                "出力フォルダに既にSharedDataが存在します。" + Environment.NewLine + "再作成してもよろしいですか？",
                APP_TITLE,
                MessageBoxButtons.YesNo,
                MessageBoxIcon.Information,
                MessageBoxDefaultButton.Button2
                ) = DialogResult.No Then

                Exit Sub
            End If

            ' This stamp names the Error file for deletion failures; DoWork later overwrites it
            ' with its own start time.
            _execDateStr = DateTime.Now.ToString("yyyyMMddHHmmss")
            ' Files are removed before subfolders. On the first failure the stack trace is
            ' appended to an Error file in the same folder and the click aborts, leaving
            ' SharedData partly emptied.
            For Each pStrFile In Directory.GetFiles(_dbOutputPath)
                Try
                    File.Delete(pStrFile)
                Catch ex As Exception
                    Dim sw As New StreamWriter(_dbOutputPath + Path.DirectorySeparatorChar + "Error_" + _execDateStr + ".txt", True, Encoding.GetEncoding("Shift_JIS"))
                    sw.WriteLine("例外発生: ファイルの削除に失敗しました。")
                    sw.WriteLine(ex.StackTrace)
                    sw.Close()
                    MessageBox.Show(Me, "ファイルの削除に失敗しました。", APP_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                    Exit Sub
                End Try
            Next

            ' Subfolders such as Ayumi are deleted with all their contents.
            For Each pStrDir In Directory.GetDirectories(_dbOutputPath)
                Try
                    Directory.Delete(pStrDir, True)
                Catch ex As Exception
                    Dim sw As New StreamWriter(_dbOutputPath + Path.DirectorySeparatorChar + "Error_" + _execDateStr + ".txt", True, Encoding.GetEncoding("Shift_JIS"))
                    sw.WriteLine("例外発生: ファイルの削除に失敗しました。")
                    sw.WriteLine(ex.StackTrace)
                    sw.Close()
                    MessageBox.Show(Me, "ファイルの削除に失敗しました。", APP_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                    Exit Sub
                End Try
            Next

        End If

        ' Controls stay disabled until RunWorkerCompleted calls EnableDisableControl(True), which
        ' prevents a second start while the worker runs.
        Cursor.Current = Cursors.WaitCursor
        EnableDisableControl(False)

        ProgressBar1.Minimum = 0
        ProgressBar1.Maximum = 100
        PnlProgress.Visible = True

        _errorMessage = ""

        BackgroundWorker1.WorkerReportsProgress = True
        ' RunWorkerAsync returns at once. The remaining work runs in DoWork on a thread-pool
        ' thread, and the UI changes only through ProgressChanged and RunWorkerCompleted.
        BackgroundWorker1.RunWorkerAsync()

    End Sub

    ''' <summary>
    ''' Runs in two passes. The first checks and unpacks each archive in turn and tracks the oldest
    ''' database version; the second opens each extracted CResult against AResult.sdf and
    ''' ConstMaster.sdf. Checks are per archive, so earlier archives are already extracted when a
    ''' later one fails. Every exception is logged and rethrown.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork

        Dim backgroundWorker = CType(sender, System.ComponentModel.BackgroundWorker)

        _execDateStr = DateTime.Now.ToString("yyyyMMddHHmmss")
        Dim logFileName As String = "CreateInfo_" + _execDateStr + ".txt"
        Dim sw As StreamWriter = Nothing
        Dim version As String = String.Empty

        Try

            ' The folder must exist before the log writer opens, because StreamWriter does not
            ' create missing directories.
            If Not Directory.Exists(_dbOutputPath) Then
                Directory.CreateDirectory(_dbOutputPath)
            End If

            sw = New StreamWriter(_dbOutputPath + Path.DirectorySeparatorChar + logFileName, True, Encoding.GetEncoding("Shift_JIS"))

            'まずDatabaseフォルダから3種のsdfファイルをコピーして事前につくっておく
            File.Copy("Database" + Path.DirectorySeparatorChar + ARESULT_SDF_FILE, _dbOutputPath + Path.DirectorySeparatorChar + ARESULT_SDF_FILE, True)
            File.Copy("Database" + Path.DirectorySeparatorChar + CONST_SDF_FILE, _dbOutputPath + Path.DirectorySeparatorChar + CONST_SDF_FILE, True)
            ' Manager.sdf is a copy of the empty CResult template, not of any backup, and all
            ' three copies overwrite files of the same name. Database is a relative path, so it
            ' resolves against the process working directory.
            File.Copy("Database" + Path.DirectorySeparatorChar + EMPTY_CRESULT_SDF_FILE, _dbOutputPath + Path.DirectorySeparatorChar + MANAGER_SDF_FILE, True)

            '各バックアップファイルの中のCResult_IO.sdfから再現
            '学級名が重なっていたら例外。また2023年度以外のバックアップが含まれていたら例外。
            '拡張子なしのバックアップファイル名はAyumiフォルダ内のフォルダ名になる

            Dim index As Integer = 1
            ' Keys are year_grade_class after StrConv Narrow, so full-width and half-width
            ' spellings of one class collide: class parts ３年２組 and 3年2組 both become 3 and 年2組.
            Dim classList = New HashSet(Of String)()
            Dim backupFileList = New List(Of String)
            ' A deferred LINQ query: Count, the For Each and the final log line each enumerate the
            ' folder again.
            Dim query = From f In Directory.GetFiles(_dbDirPath)
                        Where Regex.IsMatch(f, REGEXP_BACKUP_FILE1) OrElse Regex.IsMatch(f, REGEXP_BACKUP_FILE2)
            Dim fileCount As Integer = query.Count
            Dim curSize As Integer = 0
            Dim schoolInfo As List(Of String) = Nothing

            ' Progress budget: 5 at the start, then for each of n archives floor(10/n) here, plus
            ' three times floor(10/n) and once floor(55/n) in the second pass. With n = 1 that
            ' sums to 100; with n = 3 it reaches 5 + 9 + 81 = 95, and ReportProgress(100) at the
            ' end covers the rest.
            curSize += 5
            backgroundWorker.ReportProgress(curSize)

            For Each filePath In query

                Dim nameElems As String() = Path.GetFileNameWithoutExtension(filePath).Split("_"c)
                ' The year and duplicate checks run before anything is extracted from this
                ' archive.
                If nameElems(0) <> TARGET_NENDO Then
                    _errorMessage = SMILE_NENDO & "年度以外のバックアップファイルが含まれています。"
                    Throw New Exception(_errorMessage)
                End If

                ' HashSet.Add returns False when the key is already present, which is how a second
                ' backup of the same class is detected.
                If Not classList.Add(nameElems(0) + "_" + StrConv(nameElems(1).Substring(0, 1), VbStrConv.Narrow) + "_" + StrConv(nameElems(1).Substring(1), VbStrConv.Narrow)) Then
                    _errorMessage = "同一学級のバックアップファイルが複数存在します。"
                    Throw New Exception(_errorMessage)
                End If

                Using zip As ZipArchive = ZipFile.OpenRead(filePath)

                    ' Only the entry name is compared, so CResult_IO.sdf is found in any folder
                    ' inside the archive; if several entries match, the first one is used.
                    Dim cResultEntry = zip.Entries.Where(Function(fi) fi.Name = "CResult_IO.sdf").FirstOrDefault
                    If cResultEntry Is Nothing Then
                        _errorMessage = "ファイルが処理途中に削除されたか、移動されました。"
                        Throw New Exception(_errorMessage)
                    End If

                    ' The three-digit index is the only link between an archive and its CResult
                    ' file, and the second pass derives the teacher code from it; index 1 gives
                    ' CResult_001.sdf.
                    Dim outputCResult As String = "CResult_" + index.ToString("000") + ".sdf"
                    cResultEntry.ExtractToFile(_dbOutputPath + Path.DirectorySeparatorChar + outputCResult, True)
                    backupFileList.Add(outputCResult)

                    '最も古いバージョンを記録
                    Dim cVersion As String = String.Empty
                    ' Opened only to read the version and disposed before the second pass reopens
                    ' the same file in exclusive mode.
                    Using cResConn As New SqlCeConnection(ConnectionString(_dbOutputPath, outputCResult))
                        cResConn.Open()

                        Dim cResSql As String = ""
                        cResSql &= " SELECT ItemValue FROM ET_TBL_0001 WHERE ItemKey = 'ST1990D02001.Version_DB'"
                        Dim cResComm As SqlCeCommand = cResConn.CreateCommand
                        cResComm.CommandText = cResSql

                        ' If several rows match, the last one read wins; if none match, cVersion
                        ' stays empty.
                        Dim cResReader As SqlCeDataReader = cResComm.ExecuteReader()
                        While cResReader.Read()
                            cVersion = cResReader("ItemValue")
                        End While

                        ' Versions are compared part by part as numbers; between "10.0" and "9.0",
                        ' "9.0" is kept.
                        If String.IsNullOrEmpty(version) OrElse New Version(version) > New Version(cVersion) Then
                            version = cVersion
                        End If

                        cResConn.Close()
                    End Using

                    ' One log line per archive: the backup name, its CResult file and that file's
                    ' version.
                    sw.WriteLine(Path.GetFileNameWithoutExtension(filePath) + " → " + outputCResult + " Ver" + cVersion)

                    index += 1

                    curSize += Math.Floor(10 / fileCount)
                    backgroundWorker.ReportProgress(curSize)

                    'ここからAyumiフォルダの処理
                    'Reportsフォルダ、AyumiImageフォルダ

                    Dim query2 = From fi In zip.Entries
                                 Where fi.Name <> "" AndAlso (fi.FullName.Contains(REPORTS_FOLDER_NAME) OrElse fi.FullName.Contains(IMAGE_FOLDER_NAME))

                    ' Folder entries have no name and are skipped; an archive with no Reports or
                    ' AyumiImage files adds nothing to Ayumi.
                    If Not query2 Is Nothing AndAlso query2.Count > 0 Then

                        ' The Reports and AyumiImage subfolders are created together with Ayumi,
                        ' for the first archive that has such files; later archives reuse them.
                        Dim ayumiFolder = _dbOutputPath + Path.DirectorySeparatorChar + AYUMI_FOLDER_NAME
                        If Not Directory.Exists(ayumiFolder) Then
                            Directory.CreateDirectory(ayumiFolder)

                            If Not Directory.Exists(ayumiFolder + Path.DirectorySeparatorChar + REPORTS_FOLDER_NAME) Then
                                Directory.CreateDirectory(ayumiFolder + Path.DirectorySeparatorChar + REPORTS_FOLDER_NAME)
                            End If

                            If Not Directory.Exists(ayumiFolder + Path.DirectorySeparatorChar + IMAGE_FOLDER_NAME) Then
                                Directory.CreateDirectory(ayumiFolder + Path.DirectorySeparatorChar + IMAGE_FOLDER_NAME)
                            End If
                        End If

                        ' Entries are flattened to their file name, so a file of the same name
                        ' from a later archive overwrites the earlier one. A path containing
                        ' AyumiImage goes to the image folder; any other match goes to Reports.
                        For Each entry In query2
                            If entry.FullName.Contains(IMAGE_FOLDER_NAME) Then
                                entry.ExtractToFile(ayumiFolder + Path.DirectorySeparatorChar + IMAGE_FOLDER_NAME + Path.DirectorySeparatorChar + entry.Name, True)
                            Else
                                entry.ExtractToFile(ayumiFolder + Path.DirectorySeparatorChar + REPORTS_FOLDER_NAME + Path.DirectorySeparatorChar + entry.Name, True)
                            End If
                        Next

                    End If

                End Using

            Next

            ' Both master connections stay open for the whole second pass. Each CResult, in index
            ' order, appends its rows to AResult.sdf and receives rows from ConstMaster.sdf.
            Using aResConn As New SqlCeConnection(ConnectionString(_dbOutputPath, ARESULT_SDF_FILE))
                Using constConn As New SqlCeConnection(ConnectionString(_dbOutputPath, CONST_SDF_FILE))
                    aResConn.Open()
                    constConn.Open()
                    For Each cResName As String In backupFileList

                        Using cResConn As New SqlCeConnection(ConnectionString(_dbOutputPath, cResName))
                            cResConn.Open()

                            '総合結果の2,3,4桁目が先生コード
                            Dim teacherCode As String = cResName.Substring(cResName.IndexOf("_") + 1, 3)
                            ' The code is the three characters after the first underscore of the
                            ' CResult name, which is the index: CResult_001.sdf gives 001. The
                            ' code is applied before CopyToAResult, so the rows copied to AResult
                            ' already carry it.
                            UpdateTeacherCode(cResConn, teacherCode)

                            ' Only the first CResult supplies the school name and term settings,
                            ' which are written once to MM_TBL_0034 after the loop.
                            If schoolInfo Is Nothing Then
                                schoolInfo = GetSchoolInfo(cResConn)
                            End If

                            curSize += Math.Floor(10 / fileCount)
                            backgroundWorker.ReportProgress(curSize)

                            'CResult_IO.sdf → AResult_FormatMaster.sdf
                            CopyToAResult(aResConn, cResConn)

                            ' The two calls below both read from ConstMaster.sdf and insert into
                            ' the current CResult, so every class receives the same shared rows.
                            curSize += Math.Floor(10 / fileCount)
                            backgroundWorker.ReportProgress(curSize)

                            'CResult_IO.sdf → ConstMaster.sdf
                            InsertET_TBL_0001(constConn, cResConn)

                            '操作区分、生徒がいなくなった場合⇒ジャンプ先の特別処理
                            UpdateRM_TBL_0002(constConn, cResConn)

                            curSize += Math.Floor(10 / fileCount)
                            backgroundWorker.ReportProgress(curSize)

                            ' With CheckBox2 checked, the listed MM tables, including the two
                            ' created ones, are also copied from ConstMaster into this CResult.
                            If CheckBox2.Checked Then

                                'ConstMaster.sdf → CResult_001.sdf
                                CopyMasterToCResult(constConn, cResConn)

                            End If
                            curSize += Math.Floor(55 / fileCount)
                            backgroundWorker.ReportProgress(curSize)

                            cResConn.Close()
                        End Using

                    Next

                    ' ConstMaster is closed here; the steps below write only to AResult.
                    constConn.Close()

                    '年度情報なしのテーブル：MM_TBL_0034
                    Dim constComm As SqlCeCommand = aResConn.CreateCommand
                    ' Writes the single MM_TBL_0034 row with id 1, blank text columns and the
                    ' GetSchoolInfo values. Index 0 is the decrypted school name, 1 is GakkiSei,
                    ' and 2 to 9 are the four From/To term pairs.
                    Dim constComm_Sql As String = " INSERT INTO MM_TBL_0034"
                    constComm_Sql &= " VALUES (1,@SchoolName,'','','','','','','','','','','',@GakkiSei,@Kikan1From,@Kikan1To,@Kikan2From,@Kikan2To,@Kikan3From,@Kikan3To,@Kikan4From,@Kikan4To)"
                    constComm.CommandText = constComm_Sql
                    constComm.Parameters.AddWithValue("@SchoolName", schoolInfo(0))
                    constComm.Parameters.AddWithValue("@GakkiSei", schoolInfo(1))
                    constComm.Parameters.AddWithValue("@Kikan1From", schoolInfo(2))
                    constComm.Parameters.AddWithValue("@Kikan1To", schoolInfo(3))
                    constComm.Parameters.AddWithValue("@Kikan2From", schoolInfo(4))
                    constComm.Parameters.AddWithValue("@Kikan2To", schoolInfo(5))
                    constComm.Parameters.AddWithValue("@Kikan3From", schoolInfo(6))
                    constComm.Parameters.AddWithValue("@Kikan3To", schoolInfo(7))
                    constComm.Parameters.AddWithValue("@Kikan4From", schoolInfo(8))
                    constComm.Parameters.AddWithValue("@Kikan4To", schoolInfo(9))
                    constComm.ExecuteNonQuery()

                    constComm = aResConn.CreateCommand
                    ' Sets the version row in AResult.sdf to the oldest version found across all
                    ' archives.
                    Dim constComm_Sql_UP As String = " UPDATE ET_TBL_0001 SET ItemValue = @ItemValue WHERE ItemKey = @ItemKey"
                    constComm.CommandText = constComm_Sql_UP
                    constComm.Parameters.AddWithValue("@ItemValue", version)
                    constComm.Parameters.AddWithValue("@ItemKey", VERSION_KEY)
                    constComm.ExecuteNonQuery()

                    aResConn.Close()

                End Using
            End Using

            backgroundWorker.ReportProgress(100)

            sw.WriteLine()
            sw.WriteLine(String.Format("{0}クラス作成 {1} Ver{2} 終了", query.Count, DateTime.Now.ToString("yyyy/M/d HH:mm"), version))
            sw.Close()
            ' Keeps the bar at 100% for one second before RunWorkerCompleted hides the panel.
            Threading.Thread.Sleep(1000)

        Catch ex As Exception

            ' sw is Nothing only when the failure happened before the log was opened.
            If sw IsNot Nothing Then
                sw.WriteLine()
                sw.WriteLine("例外が発生したため、処理を中断します。")
                sw.Close()
            End If

            ' A bare Throw keeps the original stack trace; BackgroundWorker then passes the
            ' exception to RunWorkerCompleted as e.Error.
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Runs on the UI thread. The DoWork budget adds at most 5 + 40 + 55 = 100 for any file count,
    ''' so the value stays within the bar's 0 to 100 range.
    ''' </summary>
    Private Sub BackgroundWorker1_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        ProgressBar1.Value = e.ProgressPercentage
        LblPercentage.Text = e.ProgressPercentage & "%"
    End Sub

    ''' <summary>
    ''' Runs on the UI thread after DoWork ends, whether it finished or threw.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted

        If Not e.Error Is Nothing Then
            ' Uses the timestamp set by DoWork, so the Error file pairs with that run's CreateInfo
            ' log.
            Dim sw As New StreamWriter(_dbOutputPath + Path.DirectorySeparatorChar + "Error_" + _execDateStr + ".txt", True, Encoding.GetEncoding("Shift_JIS"))
            sw.WriteLine("例外発生: " + e.Error.Message)
            sw.WriteLine(e.Error.StackTrace)
            sw.Close()

            '処理途中のSDFファイルは作成されるので削除
            For Each pStrFile In Directory.GetFiles(_dbOutputPath)
                ' Only top-level .sdf files are removed, including the copied templates and
                ' Manager.sdf. Logs and the Ayumi folder remain, and a file that cannot be deleted
                ' is skipped without notice.
                If pStrFile.EndsWith(".sdf") Then
                    Try
                        File.Delete(pStrFile)
                    Catch ex As Exception
                    End Try
                End If
            Next

            If String.IsNullOrEmpty(_errorMessage) Then
                MessageBox.Show(Me, "処理中に例外が発生しました。エラーログを確認してください。", APP_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Else
                MessageBox.Show(Me, _errorMessage, APP_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            End If

        Else
            MessageBox.Show(Me, "処理が完了しました。", APP_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        End If

        ' The reset runs on both paths and re-enables the controls disabled in BtnExecute_Click.
        Cursor.Current = Cursors.Default
        PnlProgress.Visible = False
        ProgressBar1.Value = 0
        LblPercentage.Text = String.Empty
        EnableDisableControl(True)

    End Sub

    ''' <summary>
    ''' Switches the inputs off during a run and back on afterwards. The output-path controls follow
    ''' CheckBox1, so they stay disabled whenever SharedData goes into the backup folder.
    ''' </summary>
    Private Sub EnableDisableControl(isEnable As Boolean)

        BtnBackupFolderSelector.Enabled = isEnable
        BtnExecute.Enabled = isEnable
        TxtBackupFolderPath.Enabled = isEnable
        CheckBox1.Enabled = isEnable

        If CheckBox1.Checked Then
            TxtOutputFolderPath.Enabled = False
            BtnOutputFolderSelector.Enabled = False
        Else
            TxtOutputFolderPath.Enabled = isEnable
            BtnOutputFolderSelector.Enabled = isEnable
        End If

        Button1.Enabled = isEnable

    End Sub

    ''' <summary>
    ''' Copies every row of MM_TBL_0003, MM_TBL_0028 and MM_TBL_0031 from one CResult into
    ''' AResult.sdf. Column lists come from the CResult's INFORMATION_SCHEMA in ordinal order, so a
    ''' table missing from the CResult is skipped, and AResult must accept the same column names.
    ''' </summary>
    Private Sub CopyToAResult(aResConn As SqlCeConnection, cResConn As SqlCeConnection)

        'CResult_IO.sdf → AResult_FormatMaster.sdf

        Dim cResSql As String = ""
        cResSql &= " SELECT"
        cResSql &= "    table_name"
        cResSql &= "   ,column_name"
        cResSql &= " FROM"
        cResSql &= "   INFORMATION_SCHEMA.COLUMNS"
        cResSql &= " WHERE"
        cResSql &= "   table_name IN ('MM_TBL_0003', 'MM_TBL_0028', 'MM_TBL_0031')"
        cResSql &= " ORDER BY"
        cResSql &= "   table_name, ordinal_position"

        '取得したテーブルデータを元にカラム名をDictionary化する
        Dim dic As New Dictionary(Of String, List(Of String))

        ' Each dictionary key is a table name; its list holds that table's columns in
        ' ordinal_position order.
        Dim cResComm As SqlCeCommand = cResConn.CreateCommand

        cResComm.CommandText = cResSql

        Dim cResReader As SqlCeDataReader = cResComm.ExecuteReader()

        While cResReader.Read()
            If Not dic.ContainsKey(cResReader("table_name")) Then
                dic.Add(cResReader("table_name"), New List(Of String))
            End If
            dic(cResReader("table_name")).Add(cResReader("column_name"))
        End While

        '3テーブルを処理
        For Each tableName In dic.Keys

            ' Holds one list per row, with values in the same order as the column list.
            Dim valuesList As New List(Of List(Of Object))

            cResSql = ""
            cResSql &= " SELECT"
            For i As Integer = 0 To dic(tableName).Count - 1
                cResSql &= "   "
                If i > 0 Then
                    cResSql &= ","
                End If
                cResSql &= QuoteIdentifier(dic(tableName)(i))
            Next
            cResSql &= " FROM"
            cResSql &= "   " + tableName

            cResComm = cResConn.CreateCommand

            cResComm.CommandText = cResSql

            cResReader = cResComm.ExecuteReader()

            '対象テーブルの値を取得
            While cResReader.Read()
                Dim values As New List(Of Object)

                For i As Integer = 0 To dic(tableName).Count - 1
                    values.Add(cResReader(dic(tableName)(i)))
                Next

                valuesList.Add(values)
            End While

            'CResult_IO.sdf → AResult_FormatMaster.sdf に値をコピー(INSERT)
            For i As Integer = 0 To valuesList.Count - 1
                ' One command per row. For columns A and B, row 0 becomes INSERT INTO MM_TBL_0003
                ' ("A","B") VALUES (@p0_0,@p1_0). Values are bound as parameters, and only the
                ' column names go through QuoteIdentifier.
                Dim comm = aResConn.CreateCommand
                Dim sql As String = ""
                sql &= " INSERT INTO " + tableName + " ("
                For j As Integer = 0 To dic(tableName).Count - 1
                    If j > 0 Then
                        sql &= ","
                    End If
                    sql &= QuoteIdentifier(dic(tableName)(j))
                Next
                sql &= ") VALUES ("
                For k As Integer = 0 To valuesList(i).Count - 1
                    If k > 0 Then
                        sql &= ","
                    End If
                    Dim prm = "@p" & k & "_" & i
                    sql &= prm
                    comm.Parameters.AddWithValue(prm, valuesList(i)(k))
                Next
                sql &= ")"
                comm.CommandText = sql
                comm.ExecuteNonQuery()
            Next

        Next

    End Sub

    ''' <summary>
    ''' Copies every row of the listed tables from ConstMaster.sdf into one CResult, but only for
    ''' tables that ConstMaster's INFORMATION_SCHEMA reports. MM_TBL_9002 and MM_TBL_9003 are
    ''' created in the CResult just before their rows go in; every other table must already exist
    ''' there.
    ''' </summary>
    Private Sub CopyMasterToCResult(constConn As SqlCeConnection, cResConn As SqlCeConnection)

        'ConstMaster.sdf → CResult_001.sdf

        Dim constSql As String = ""
        constSql &= " SELECT"
        constSql &= "    table_name"
        constSql &= "   ,column_name"
        constSql &= " FROM"
        constSql &= "   INFORMATION_SCHEMA.COLUMNS"
        constSql &= " WHERE"
        constSql &= "   table_name IN ("
        constSql &= "     'MM_TBL_0002',"
        constSql &= "     'MM_TBL_0005',"
        constSql &= "     'MM_TBL_0006',"
        constSql &= "     'MM_TBL_0008',"
        constSql &= "     'MM_TBL_0011',"
        constSql &= "     'MM_TBL_0014',"
        constSql &= "     'MM_TBL_0015',"
        constSql &= "     'MM_TBL_0020',"
        constSql &= "     'MM_TBL_0021',"
        constSql &= "     'MM_TBL_0022',"
        constSql &= "     'MM_TBL_0023',"
        constSql &= "     'MM_TBL_0024',"
        constSql &= "     'MM_TBL_0027',"
        constSql &= "     'MM_TBL_0029',"
        constSql &= "     'MM_TBL_0036',"
        constSql &= "     'MM_TBL_0037',"
        constSql &= "     'MM_TBL_0039',"
        constSql &= "     'MM_TBL_0040',"
        constSql &= "     'MM_TBL_0041',"
        constSql &= "     'MM_TBL_0042',"
        constSql &= "     'MM_TBL_0043',"
        constSql &= "     'MM_TBL_0044',"
        constSql &= "     'MM_TBL_0045',"
        constSql &= "     'MM_TBL_0046',"
        constSql &= "     'MM_TBL_0047',"
        constSql &= "     'MM_TBL_0048',"
        constSql &= "     'MM_TBL_0049',"
        constSql &= "     'MM_TBL_0050',"
        constSql &= "     'MM_TBL_0051',"
        constSql &= "     'MM_TBL_0053',"
        constSql &= "     'MM_TBL_0055',"
        constSql &= "     'MM_TBL_9001',"
        constSql &= "     'MM_TBL_9002',"
        constSql &= "     'MM_TBL_9003'"
        constSql &= "   )"
        constSql &= " ORDER BY"
        constSql &= "   table_name, ordinal_position"

        '取得したテーブルデータを元にカラム名をDictionary化する
        Dim dic As New Dictionary(Of String, List(Of String))

        Dim constComm As SqlCeCommand = constConn.CreateCommand

        constComm.CommandText = constSql

        Dim constReader As SqlCeDataReader = constComm.ExecuteReader()

        While constReader.Read()
            If Not dic.ContainsKey(constReader("table_name")) Then
                dic.Add(constReader("table_name"), New List(Of String))
            End If
            dic(constReader("table_name")).Add(constReader("column_name"))
        End While

        '対象テーブルを処理
        For Each tableName In dic.Keys

            Dim valueList As New List(Of List(Of Object))

            constSql = ""
            constSql &= " SELECT"

            For i As Integer = 0 To dic(tableName).Count - 1
                constSql &= "   "
                If i > 0 Then
                    constSql &= ","
                End If
                constSql &= """" + dic(tableName)(i) + """"
            Next

            constSql &= " FROM"
            constSql &= "   " + tableName

            constComm = constConn.CreateCommand

            constComm.CommandText = constSql

            constReader = constComm.ExecuteReader()

            '対象テーブルの値を取得
            While constReader.Read()
                Dim values As New List(Of Object)

                For i As Integer = 0 To dic(tableName).Count - 1
                    values.Add(constReader(dic(tableName)(i)))
                Next

                valueList.Add(values)
            End While

            'CREATE
            Dim createSql As String = ""
            ' Only these two tables get a CREATE TABLE, each with a fixed column list.
            If tableName = "MM_TBL_9002" Then
                createSql = " CREATE TABLE " + tableName + " ("
                createSql &= "   TableName           nvarchar(15),"
                createSql &= "   IsReferences        bit,"
                createSql &= "   IsUpdates           bit,"
                createSql &= "   IsSingleAccess      bit,"
                createSql &= "   BelongDbFileType    tinyint"
                createSql &= " )"
            ElseIf tableName = "MM_TBL_9003" Then
                createSql = " CREATE TABLE " + tableName + " ("
                createSql &= "   EventName           nvarchar(50),"
                createSql &= "   SrcDbFileType       tinyint,"
                createSql &= "   DstDbFileType       tinyint,"
                createSql &= "   SyncTableName       nvarchar(15),"
                createSql &= "   IsApplySrcAllClass  bit"
                createSql &= " )"
            End If

            If Not String.IsNullOrEmpty(createSql) Then
                Dim comm = cResConn.CreateCommand
                comm.CommandText = createSql
                comm.ExecuteNonQuery()
            End If

            'INSERT
            For i As Integer = 0 To valueList.Count - 1
                Dim comm = cResConn.CreateCommand
                Dim sql As String = ""
                sql &= " INSERT INTO " + tableName + " ("
                For j As Integer = 0 To dic(tableName).Count - 1
                    If j > 0 Then
                        sql &= ", "
                    End If
                    sql &= """" + dic(tableName)(j) + """"
                Next
                sql &= ") VALUES ("
                For k As Integer = 0 To valueList(i).Count - 1
                    If k > 0 Then
                        sql &= ","
                    End If
                    ' A parameter name is the column name plus the row index, so column TableName
                    ' in row 0 binds as @TableName0, unlike the positional names in CopyToAResult.
                    Dim prm = "@" & dic(tableName)(k) & i
                    sql &= prm
                    comm.Parameters.AddWithValue(prm, valueList(i)(k))
                Next
                sql &= ")"
                comm.CommandText = sql
                comm.ExecuteNonQuery()
            Next

        Next

    End Sub

    ''' <summary>
    ''' Gives every TeacherCode column in the CResult one code per class. First the column list is
    ''' read. Then MM_TBL_0028 rows whose code has no match in MM_TBL_0003 are deleted, while the
    ''' original codes still differ. After the UPDATE below every code equals teacherCode, so that
    ''' check could no longer tell the rows apart.
    ''' </summary>
    Private Sub UpdateTeacherCode(conn As SqlCeConnection, teacherCode As String)

        'データ補正
        '1. すべてのテーブルの存在するTeacherCodeカラムを補正
        '2. NOT EXIST(MM_TBL_0003(学校マスタ) WHERE TeacherCode)なMM_TBL_0028(教員マスタ) の行を削除

        '1. すべてのテーブルの存在するTeacherCodeカラムを補正
        'すべてのテーブルの存在するTeacherCodeカラムを取得
        Dim sql As String = ""
        sql &= " Select"
        sql &= "    table_name"
        sql &= "   ,column_name"
        sql &= " FROM"
        sql &= "   INFORMATION_SCHEMA.COLUMNS"
        sql &= " WHERE"
        sql &= "   column_name = 'TeacherCode'"
        sql &= " ORDER BY"
        sql &= "   table_name"

        Dim list As New List(Of String())

        Dim comm As SqlCeCommand = conn.CreateCommand

        comm.CommandText = sql

        Dim reader As SqlCeDataReader = comm.ExecuteReader()

        While reader.Read()
            Dim elem As String() = {reader("table_name"), reader("column_name")}
            list.Add(elem)
        End While

        sql = "DELETE FROM MM_TBL_0028 WHERE NOT EXISTS(SELECT 1 FROM MM_TBL_0003 WHERE MM_TBL_0003.TeacherCode = MM_TBL_0028.TeacherCode)"
        Dim comm2 As SqlCeCommand = conn.CreateCommand
        comm2.CommandText = sql
        comm2.ExecuteNonQuery()

        'すべてのテーブルのTeacherCodeを処理対象の先生番号にUPDATEする
        sql = ""
        ' There is no WHERE clause, so every row of each listed table is rewritten. Table and
        ' column names go in through QuoteIdentifier and the code as a parameter.
        sql &= " UPDATE"
        sql &= "   {0}"
        sql &= " SET"
        sql &= "   {1} = @TeacherCode"

        For Each elem As String() In list
            Dim comm3 As SqlCeCommand = conn.CreateCommand
            comm3.CommandText = String.Format(sql, QuoteIdentifier(elem(0)), QuoteIdentifier(elem(1)))
            comm3.Parameters.AddWithValue("@TeacherCode", teacherCode)
            comm3.ExecuteNonQuery()
        Next

    End Sub

    ''' <summary>
    ''' Wraps a name in double quotes and doubles any quote inside it, so a"b becomes "a""b".
    ''' </summary>
    Private Function QuoteIdentifier(name As String) As String
        Return """" & name.Replace("""", """""") & """"
    End Function

    ''' <summary>
    ''' Returns the decrypted school name followed by the nine ET_TBL_0002 values in SELECT order:
    ''' the ten strings DoWork uses for MM_TBL_0034. Each query uses TOP(1); if a table has no row,
    ''' its values are absent and the later indexes shift.
    ''' </summary>
    Private Function GetSchoolInfo(conn As SqlCeConnection) As List(Of String)

        '年度なしマスタの生成に必要となる値を取得する（学校名、学期制、学期期間）
        Dim result As New List(Of String)

        Dim sql As String = ""
        sql &= " SELECT"
        sql &= "   TOP(1)"
        sql &= "   SchoolName"
        sql &= " FROM"
        sql &= "   MM_TBL_0003"

        Dim comm As SqlCeCommand = conn.CreateCommand

        comm.CommandText = sql

        Dim reader As SqlCeDataReader = comm.ExecuteReader()

        'MM_TBL_0003の1レコードを取得
        While reader.Read()
            '学校名は暗号化されているため復号化が必要
            result.Add(DecryptString(reader("SchoolName")))
        End While

        'ET_TBL_0002(学期期間設定)から1レコードが取得できることを想定している
        sql = ""
        sql &= " SELECT"
        sql &= "   TOP(1)"
        sql &= "    GakkiSei"
        sql &= "   ,Kikan1From"
        sql &= "   ,Kikan1To"
        sql &= "   ,Kikan2From"
        sql &= "   ,Kikan2To"
        sql &= "   ,Kikan3From"
        sql &= "   ,Kikan3To"
        sql &= "   ,Kikan4From"
        sql &= "   ,Kikan4To"
        sql &= " FROM"
        sql &= "   ET_TBL_0002"

        Dim comm2 As SqlCeCommand = conn.CreateCommand

        comm2.CommandText = sql

        reader = comm2.ExecuteReader()

        While reader.Read()
            result.Add(reader("GakkiSei"))
            result.Add(reader("Kikan1From"))
            result.Add(reader("Kikan1To"))
            result.Add(reader("Kikan2From"))
            result.Add(reader("Kikan2To"))
            result.Add(reader("Kikan3From"))
            result.Add(reader("Kikan3To"))
            result.Add(reader("Kikan4From"))
            result.Add(reader("Kikan4To"))
        End While

        Return result

    End Function

    ''' <summary>
    ''' Appends every RM_TBL_0002 row of ConstMaster.sdf to the CResult through an updatable result
    ''' set. It copies the first 22 columns by ordinal, so both files must share that column order.
    ''' The target result set is opened with the same SELECT * only to create and insert records;
    ''' its rows are never read.
    ''' </summary>
    Private Sub UpdateRM_TBL_0002(constConn As SqlCeConnection, cResConn As SqlCeConnection)

        Dim sql As String = ""
        sql &= " SELECT"
        sql &= "   *"
        sql &= " FROM"
        sql &= "   RM_TBL_0002"

        ' SqlCeCommandオブジェクトを作成
        Dim cmdConst As SqlCeCommand = constConn.CreateCommand()

        ' SqlCeCommandオブジェクトにSQL文を設定
        cmdConst.CommandText = sql

        Dim cmdCRes As SqlCeCommand = cResConn.CreateCommand()

        cmdCRes.CommandText = sql

        Dim reader As SqlCeDataReader = cmdConst.ExecuteReader()
        Dim rs As SqlCeResultSet = cmdCRes.ExecuteResultSet(ResultSetOptions.Updatable)

        While reader.Read
            Dim record As SqlCeUpdatableRecord = rs.CreateRecord()

            record.SetValue(0, reader.GetValue(0))
            record.SetValue(1, reader.GetValue(1))
            record.SetValue(2, reader.GetValue(2))
            record.SetValue(3, reader.GetValue(3))
            record.SetValue(4, reader.GetValue(4))
            record.SetValue(5, reader.GetValue(5))
            record.SetValue(6, reader.GetValue(6))
            record.SetValue(7, reader.GetValue(7))
            record.SetValue(8, reader.GetValue(8))
            record.SetValue(9, reader.GetValue(9))
            record.SetValue(10, reader.GetValue(10))
            record.SetValue(11, reader.GetValue(11))
            record.SetValue(12, reader.GetValue(12))
            record.SetValue(13, reader.GetValue(13))
            record.SetValue(14, reader.GetValue(14))
            record.SetValue(15, reader.GetValue(15))
            record.SetValue(16, reader.GetValue(16))
            record.SetValue(17, reader.GetValue(17))
            record.SetValue(18, reader.GetValue(18))
            record.SetValue(19, reader.GetValue(19))
            record.SetValue(20, reader.GetValue(20))
            record.SetValue(21, reader.GetValue(21))

            rs.Insert(record)
        End While

    End Sub

    ''' <summary>
    ''' Copies into the CResult the ET_TBL_0001 rows that ConstMaster holds for Nendo 0, Gakunen 0
    ''' and Kumi '00', excluding the version row. Five columns are copied by ordinal through an
    ''' updatable result set, as in UpdateRM_TBL_0002.
    ''' </summary>
    Private Sub InsertET_TBL_0001(constConn As SqlCeConnection, cResConn As SqlCeConnection)

        Dim sql As String = ""
        sql &= " SELECT"
        sql &= "   *"
        sql &= " FROM"
        sql &= "   ET_TBL_0001"
        sql &= " WHERE"
        sql &= "   Nendo = 0 And Gakunen = 0 And Kumi = '00' And ItemKey != 'ST1990D02001.Version_DB'"

        ' SqlCeCommandオブジェクトを作成
        Dim cmdConst As SqlCeCommand = constConn.CreateCommand()

        ' SqlCeCommandオブジェクトにSQL文を設定
        cmdConst.CommandText = sql

        Dim cmdCRes As SqlCeCommand = cResConn.CreateCommand()

        cmdCRes.CommandText = sql

        Dim reader As SqlCeDataReader = cmdConst.ExecuteReader()
        Dim rs As SqlCeResultSet = cmdCRes.ExecuteResultSet(ResultSetOptions.Updatable)

        While reader.Read
            Dim record As SqlCeUpdatableRecord = rs.CreateRecord()

            record.SetValue(0, reader.GetValue(0))
            record.SetValue(1, reader.GetValue(1))
            record.SetValue(2, reader.GetValue(2))
            record.SetValue(3, reader.GetValue(3))
            record.SetValue(4, reader.GetValue(4))

            rs.Insert(record)
        End While

    End Sub

    ''' <summary>
    ''' Builds a SQL Server Compact connection string for one file, with exclusive access and the
    ''' fixed password. It sets the process-wide DataDirectory value on every call, and the Data
    ''' Source is written relative to DataDirectory; all calls here pass _dbOutputPath.
    ''' </summary>
    Private Function ConnectionString(dbDirPath As String, dbFilePath As String) As String

        Dim wBuilder As StringBuilder = New StringBuilder()

        AppDomain.CurrentDomain.SetData("DataDirectory", dbDirPath)

        wBuilder.AppendFormat("Data Source=|DataDirectory|\{0};", dbFilePath)
        wBuilder.AppendFormat("Persist Security Info=False;")
        '排他アクセス
        wBuilder.AppendFormat("Mode = Exclusive;")
        wBuilder.AppendFormat("Password={0};", DB_PASSWORD)
        wBuilder.AppendFormat("Max Database Size={0};", "4091")

        Return wBuilder.ToString()

    End Function

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Shows a message and returns False when the backup folder is blank, missing or has no file
    ''' matching either name pattern. It does the same when a separate output folder is required and
    ''' is missing. The paths are set only on success, so a failed check keeps the previous run's
    ''' values.
    ''' </summary>
    Private Function CheckFolderPath() As Boolean

        'バックアップファイルのあるフォルダと、出力フォルダのパスが指定されているか確認する。

        If String.IsNullOrEmpty(TxtBackupFolderPath.Text) OrElse Not Directory.Exists(TxtBackupFolderPath.Text) Then
            MessageBox.Show("バックアップファイルの存在するフォルダを指定してください。", APP_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Return False
        End If

        Dim fileList() As String = Directory.GetFiles(TxtBackupFolderPath.Text)

        If fileList.Count = 0 OrElse fileList.Where(Function(f) Regex.IsMatch(f, REGEXP_BACKUP_FILE1) OrElse Regex.IsMatch(f, REGEXP_BACKUP_FILE2)).Count = 0 Then
            MessageBox.Show("バックアップファイルの存在するフォルダを指定してください。", APP_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Return False
        End If

        _dbDirPath = TxtBackupFolderPath.Text

        If Not CheckBox1.Checked Then
            If String.IsNullOrEmpty(TxtOutputFolderPath.Text) OrElse Not Directory.Exists(TxtOutputFolderPath.Text) Then
                MessageBox.Show("出力先のフォルダを指定してください。", APP_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Return False
            End If
            ' SharedData itself need not exist yet; DoWork creates it.
            _dbOutputPath = TxtOutputFolderPath.Text & Path.DirectorySeparatorChar & OUTPUT_FOLDER_NAME
        Else
            '対象フォルダ内にSharedDataを出力する
            _dbOutputPath = TxtBackupFolderPath.Text & Path.DirectorySeparatorChar & OUTPUT_FOLDER_NAME
        End If

        Return True

    End Function

    '復号化
    Private Function DecryptString(text As String) As String
        ' Undoes the CryptWord XOR on each UTF-16 code unit; a null input gives an empty string.
        If text Is Nothing Then
            Return ""
        End If

        ' GetBytes yields two bytes per character, so the Step 2 loop always finds a full pair.
        Dim buf As Byte() = GetBytes(text)
        For i As Integer = 0 To buf.Length - 1 Step 2
            Dim word As UInt32 = CryptWord(buf(i), buf(i + 1))

            ' The low byte goes first, matching GetBytes, so Encoding.Unicode (little-endian
            ' UTF-16) rebuilds the characters.
            buf(i) = CType(word Mod 256, Byte)
            buf(i + 1) = CType(word \ 256, Byte)
        Next

        Return Encoding.Unicode.GetString(buf)
    End Function

    '暗号化と復号化に使用するメソッド
    Private Function GetBytes(str As String) As Byte()
        Dim chars As Char() = str.ToCharArray()
        Dim buf As Byte() = New Byte(chars.Length * 2 - 1) {}
        For i As Integer = 0 To chars.Length - 1
            Dim n As Integer = AscW(chars(i))

            ' Splits each code unit low byte first: U+3042 gives 0x42 then 0x30, and 'A' gives 65
            ' then 0.
            buf(i * 2) = CType(n Mod 256, Byte)
            buf(i * 2 + 1) = CType(n \ 256, Byte)
        Next

        Return buf
    End Function

    '暗号化と復号化に使用するメソッド
    Private Function CryptWord(b1 As Byte, b2 As Byte) As UInt32
        ' b1 is the low byte and b2 the high byte of one code unit, which is XORed with a fixed
        ' 16-bit constant. The same XOR applied twice restores the input, so one routine serves
        ' both directions.
        Return CType(b1 + b2 * 256, UInt32) Xor CType(&HABCE, UInt32)
    End Function

    '出力フォルダにSharedDataを出力するチェックボックス
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        ' Applies the same rule as EnableDisableControl while no run is active.
        BtnOutputFolderSelector.Enabled = Not CheckBox1.Checked
        TxtOutputFolderPath.Enabled = Not CheckBox1.Checked
    End Sub

    ''' <summary>
    ''' Handles clicks on both Label1 and Label4, reading the state from Label1's text. ＋ expands
    ''' the form to a height of 280 and Panel1 to 50; any other text collapses them to 250 and 30.
    ''' </summary>
    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click, Label4.Click
        If "＋" = Label1.Text Then
            Label1.Text = "－"
            Size = New System.Drawing.Size(Size.Width, 280)
            Panel1.Size = New System.Drawing.Size(Panel1.Size.Width, 50)
        Else
            Label1.Text = "＋"
            Size = New System.Drawing.Size(Size.Width, 250)
            Panel1.Size = New System.Drawing.Size(Panel1.Size.Width, 30)
        End If
    End Sub
End Class
