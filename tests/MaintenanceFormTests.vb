Imports System.ComponentModel
Imports System.Reflection
Imports System.Text

''' <summary>
''' Drives MaintenanceForm as the program creates it; the message boxes of 実行 and of the completion
''' handler stay above these tests, which start at CheckFolderPath and DoWork.
''' </summary>
Public Class MaintenanceFormTests
    Implements IDisposable

    ''' <summary>
    ''' Plain school name; MakeArchive stores it encrypted, and AResult's MM_TBL_0034 is expected to
    ''' hold it in this plain form again.
    ''' </summary>
    Const SCHOOL_NAME As String = "テスト小学校"

    ''' <summary>
    ''' Initializers run in declaration order, so _root exists before _backup is made inside it;
    ''' each test gets its own random temp folder.
    ''' </summary>
    Private ReadOnly _root As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    Private ReadOnly _backup As String = Directory.CreateDirectory(Path.Combine(_root, "backup")).FullName

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Recursive delete removes the archives, the working .sdf and any SharedData output the
        ' test made.
        Directory.Delete(_root, True)
    End Sub

    ''' <summary>
    ''' Looks up a non-public instance method by name and invokes it; an exception thrown inside
    ''' comes back wrapped in TargetInvocationException, which the failure theory unwraps.
    ''' </summary>
    Private Shared Function CallPrivate(target As Object, name As String, ParamArray args As Object()) As Object
        Return target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, args)
    End Function

    ''' <summary>
    ''' The field value is converted to String on return, so it only suits string fields such as
    ''' _dbOutputPath and _errorMessage.
    ''' </summary>
    Private Shared Function GetPrivate(form As MaintenanceForm, name As String) As String
        Return GetType(MaintenanceForm).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form)
    End Function

    ''' <summary>
    ''' Returns column 0 of every row as text, so results compare directly with string arrays in
    ''' Assert.Equal.
    ''' </summary>
    Private Shared Function Values(sdf As String, sql As String) As List(Of String)
        Dim result As New List(Of String)
        Using conn As New SqlCeConnection("Data Source=" & sdf)
            conn.Open()
            Dim comm = conn.CreateCommand()
            comm.CommandText = sql
            Dim reader = comm.ExecuteReader()
            While reader.Read()
                result.Add(reader.GetValue(0).ToString())
            End While
        End Using
        Return result
    End Function

    ''' <summary>
    ''' A class archive made from Database/CResult.sdf: its version, term settings, the school (name
    ''' encrypted as the class database holds it) with teacher T1, the unreferenced teacher T9, and
    ''' a Reports folder entry with one report file, and one image file.
    ''' </summary>
    Private Sub MakeArchive(form As MaintenanceForm, name As String, version As String, Optional withDb As Boolean = True)
        ' The same working copy is overwritten on each call, and each zip is built right after its
        ' inserts, so every archive carries only its own rows.
        Dim sdf = Path.Combine(_root, "CResult_IO.sdf")
        File.Copy(Path.Combine("Database", "CResult.sdf"), sdf, True)
        Using conn As New SqlCeConnection("Data Source=" & sdf)
            conn.Open()
            Dim comm = conn.CreateCommand()
            ' All five inserts run in one command; GakkiSei 3 and Kikan1From 2023-04-01 reappear
            ' in the MM_TBL_0034 check.
            comm.CommandText = "INSERT INTO ET_TBL_0001 VALUES (0, 0, '00', 'ST1990D02001.Version_DB', @Version);" &
                " INSERT INTO ET_TBL_0002 VALUES (3, '2023-04-01', '2023-07-20', '2023-09-01', '2023-12-22', '2024-01-09', '2024-03-25', '', '');" &
                " INSERT INTO MM_TBL_0003 VALUES ('T1', @SchoolName);" &
                " INSERT INTO MM_TBL_0028 VALUES ('T1'), ('T9');" &
                " INSERT INTO MM_TBL_0031 VALUES ('T1')"
            comm.Parameters.AddWithValue("@Version", version)
            comm.Parameters.AddWithValue("@SchoolName", CallPrivate(form, "DecryptString", SCHOOL_NAME))
            comm.ExecuteNonQuery()
        End Using
        ' Entry names carry the version, so the report and image found in SharedData show which
        ' archive each came from.
        Using zip = ZipFile.Open(Path.Combine(_backup, name), ZipArchiveMode.Create)
            ' With withDb False the archive has no database entry, which drives the third failure
            ' case.
            If withDb Then
                zip.CreateEntryFromFile(sdf, "Data/CResult_IO.sdf")
            End If
            zip.CreateEntry("Reports/")
            zip.CreateEntry("Reports/report" & version & ".txt")
            zip.CreateEntry("AyumiImage/image" & version & ".png")
        End Using
    End Sub

    ''' <summary>
    ''' Runs DoWork as 実行 starts it, after CheckFolderPath; returns the SharedData folder.
    ''' </summary>
    Private Function Run(form As MaintenanceForm) As String
        ' CheckFolderPath must succeed first, since it sets _dbOutputPath; calling DoWork directly
        ' runs it synchronously on the test thread.
        form.TxtBackupFolderPath.Text = _backup
        form.TxtOutputFolderPath.Text = _root
        Assert.True(CallPrivate(form, "CheckFolderPath"))
        ' BackgroundWorker.ReportProgress throws unless WorkerReportsProgress is True.
        form.BackgroundWorker1.WorkerReportsProgress = True
        CallPrivate(form, "BackgroundWorker1_DoWork", form.BackgroundWorker1, New DoWorkEventArgs(Nothing))
        Return Path.Combine(_root, "SharedData")
    End Function

    <Fact>
    Public Sub OutputGoesIntoSharedDataOfTheOutputOrTheBackupFolder()
        Using form As New MaintenanceForm
            ' An empty file with a valid archive name is enough for CheckFolderPath to pass, so
            ' the file is not opened at this stage.
            File.WriteAllText(Path.Combine(_backup, "2023年_3年1組_担任_20240301120000.zip"), "")
            form.TxtBackupFolderPath.Text = _backup
            form.TxtOutputFolderPath.Text = _root
            Assert.True(CallPrivate(form, "CheckFolderPath"))
            Assert.Equal(Path.Combine(_root, "SharedData"), GetPrivate(form, "_dbOutputPath"))

            ' Checking CheckBox1 disables the output path controls and moves SharedData under the
            ' backup folder instead.
            form.CheckBox1.Checked = True
            Assert.False(form.TxtOutputFolderPath.Enabled)
            Assert.False(form.BtnOutputFolderSelector.Enabled)
            Assert.True(CallPrivate(form, "CheckFolderPath"))
            Assert.Equal(Path.Combine(_backup, "SharedData"), GetPrivate(form, "_dbOutputPath"))
        End Using
    End Sub

    <Fact>
    Public Sub DetailedSettingsGrowAndShrinkTheWindow()
        Using form As New MaintenanceForm
            ' Expanding the details grows the form by 30 (250 to 280) and the panel by 20 (30 to
            ' 50); clicking Label1 reverses both.
            CallPrivate(form.Label4, "OnClick", EventArgs.Empty)
            Assert.Equal("－", form.Label1.Text)
            Assert.Equal(280, form.Height)
            Assert.Equal(50, form.Panel1.Height)

            CallPrivate(form.Label1, "OnClick", EventArgs.Empty)
            Assert.Equal("＋", form.Label1.Text)
            Assert.Equal(250, form.Height)
            Assert.Equal(30, form.Panel1.Height)
        End Using
    End Sub

    <Fact>
    Public Sub BuildsSharedDataFromTwoClassArchives()
        Using form As New MaintenanceForm
            ' The two name forms, a timestamp and 学級データ plus a date, are both expected to be
            ' accepted and become classes 001 and 002.
            MakeArchive(form, "2023年_3年1組_担任_20240301120000.zip", "2.1")
            MakeArchive(form, "2023年_3年2組_担任_学級データ20240301.zip", "2.0")
            Dim sharedData = Run(form)

            For Each code In {"001", "002"}
                Dim sdf = Path.Combine(sharedData, "CResult_" & code & ".sdf")
                ' Teacher T1 is expected to become the class code, and the unreferenced T9 to
                ' disappear, leaving one row.
                Assert.Equal({code}, Values(sdf, "SELECT TeacherCode FROM MM_TBL_0028"))
                Assert.Equal({code}, Values(sdf, "SELECT TeacherCode FROM MM_TBL_0003"))
                Assert.Equal({"Common.Format", "Common.Print"}, Values(sdf, "SELECT ItemKey FROM ET_TBL_0001 WHERE Nendo = 0 AND ItemKey LIKE 'Common.%' ORDER BY 1"))
                Assert.Equal({"a1", "b1"}, Values(sdf, "SELECT Column01 FROM RM_TBL_0002 ORDER BY 1"))
                ' Without CheckBox2 no master subjects are restored into the class databases.
                Assert.Empty(Values(sdf, "SELECT Code FROM MM_TBL_0002"))
            Next

            Dim aResult = Path.Combine(sharedData, "AResult.sdf")
            For Each table In {"MM_TBL_0003", "MM_TBL_0028", "MM_TBL_0031"}
                ' AResult gathers both class codes in each of the three teacher tables.
                Assert.Equal({"001", "002"}, Values(aResult, "SELECT TeacherCode FROM " & table & " ORDER BY 1"))
            Next
            Assert.Equal({SCHOOL_NAME & " 3 2023-04-01"}, Values(aResult, "SELECT SchoolName || ' ' || GakkiSei || ' ' || Kikan1From FROM MM_TBL_0034"))
            ' AResult holds 2.0, the second archive's version, not 2.1.
            Assert.Equal({"2.0"}, Values(aResult, "SELECT ItemValue FROM ET_TBL_0001 WHERE ItemKey = 'ST1990D02001.Version_DB'"))

            Assert.True(File.Exists(Path.Combine(sharedData, "Manager.sdf")))
            Assert.True(File.Exists(Path.Combine(sharedData, "Ayumi", "Reports", "report2.1.txt")))
            Assert.True(File.Exists(Path.Combine(sharedData, "Ayumi", "AyumiImage", "image2.0.png")))
            ' Single requires exactly one CreateInfo log; the log is read as Shift_JIS.
            Dim log = File.ReadAllText(Directory.GetFiles(sharedData, "CreateInfo_*.txt").Single(), Encoding.GetEncoding("Shift_JIS"))
            ' Only the CResult_00 prefix is checked, so which code the second archive gets is not
            ' pinned down.
            Assert.Contains("2023年_3年2組_担任_学級データ20240301 → CResult_00", log)
            Assert.Contains("2クラス作成", log)
            Assert.Equal(100, form.ProgressBar1.Value)
        End Using
    End Sub

    <Fact>
    Public Sub RestoresMasterSettingsIntoEachClass()
        Using form As New MaintenanceForm
            MakeArchive(form, "2023年_3年1組_担任_20240301120000.zip", "2.1")
            ' CheckBox2 restores two subjects into MM_TBL_0002 and records the table in
            ' MM_TBL_9002 and a Sync event in MM_TBL_9003.
            form.CheckBox2.Checked = True
            Dim sdf = Path.Combine(Run(form), "CResult_001.sdf")

            Assert.Equal({"国語", "算数"}, Values(sdf, "SELECT Name FROM MM_TBL_0002 ORDER BY Code"))
            Assert.Equal({"MM_TBL_0002"}, Values(sdf, "SELECT TableName FROM MM_TBL_9002"))
            Assert.Equal({"Sync"}, Values(sdf, "SELECT EventName FROM MM_TBL_9003"))
        End Using
    End Sub

    ''' <summary>
    ''' Cases: a 2022 archive when 2023 is expected; one class written with full-width and
    ''' half-width digits; an archive with no database entry.
    ''' </summary>
    <Theory>
    <InlineData("2022年_3年1組_担任_20230301120000.zip", Nothing, True, "2023年度以外のバックアップファイルが含まれています。")>
    <InlineData("2023年_３年１組_担任_20240301120000.zip", "2023年_3年1組_担任_学級データ20240302.zip", True, "同一学級のバックアップファイルが複数存在します。")>
    <InlineData("2023年_3年1組_担任_20240301120000.zip", Nothing, False, "ファイルが処理途中に削除されたか、移動されました。")>
    Public Sub KnownFailuresStopTheRunWithTheirMessage(first As String, second As String, withDb As Boolean, message As String)
        Using form As New MaintenanceForm
            MakeArchive(form, first, "2.1", withDb)
            If second IsNot Nothing Then
                MakeArchive(form, second, "2.0")
            End If

            ' Reflection wraps the form's exception, so the message is read from InnerException
            ' and must also be stored in _errorMessage.
            Dim ex = Assert.Throws(Of TargetInvocationException)(Sub() Run(form))
            Assert.Equal(message, ex.InnerException.Message)
            Assert.Equal(message, GetPrivate(form, "_errorMessage"))
        End Using
    End Sub

End Class
