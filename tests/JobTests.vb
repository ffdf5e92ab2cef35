Imports System.IO
Imports System.Net
Imports ElraVan.Common
Imports Xunit

''' <summary>
''' One test per job of the program, each through the program as its users start it (the update
''' check and Run at logon through the classes its menu calls).
''' </summary>
Public Class JobTests
    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test gets its own scratch folder with a
    ''' fresh Windows, temp and home folder, registry and event log.
    ''' </summary>
    Private ReadOnly mRun As New ProgramRun

    <Fact>
    Public Sub Temp_and_dump_are_the_default_and_lose_old_temp_files_and_every_dump()
        ' MakeFile's second argument sets both the write and the access time that many days back,
        ' so 5 makes a file old and 0 makes one that was just written.
        Dim lUserOld As String = mRun.MakeFile("tmp/TEMP/old.tmp", 5)
        Dim lUserNew As String = mRun.MakeFile("tmp/TEMP/new.tmp", 0)
        Dim lWindowsOld As String = mRun.MakeFile("win/TEMP/sub/old.tmp", 5)
        Dim lDump As String = mRun.MakeFile("win/USER.DMP", 0)

        ' An empty command line leaves only the three switches that Run always adds, so the
        ' program's default jobs run.
        Assert.Equal(0, mRun.Run(""))

        Assert.False(File.Exists(lUserOld))
        Assert.True(File.Exists(lUserNew))
        ' The whole subfolder of the Windows temp folder is expected to go, not only the old file
        ' in it.
        Assert.False(Directory.Exists(Path.GetDirectoryName(lWindowsOld)))
        Assert.False(File.Exists(lDump))
    End Sub

    <Fact>
    Public Sub Dump_deletes_the_dump_files_whatever_their_age_and_nothing_else()
        Dim lMemory As String = mRun.MakeFile("win/MEMORY.DMP", 0)
        Dim lUser As String = mRun.MakeFile("win/USER.DMP", 0)
        Dim lTemp As String = mRun.MakeFile("tmp/TEMP/old.tmp", 5)

        Assert.Equal(0, mRun.Run("/Dump"))

        Assert.False(File.Exists(lMemory))
        Assert.False(File.Exists(lUser))
        Assert.True(File.Exists(lTemp))
    End Sub

    <Fact>
    Public Sub Path_cleans_each_folder_of_the_list()
        Dim lOldA As String = mRun.MakeFile("a/sub/old.txt", 5)
        Dim lOldB As String = mRun.MakeFile("b/old.txt", 5)
        Dim lNewB As String = mRun.MakeFile("b/new.txt", 0)

        ' Several folders are joined with | inside one quoted value; ArgumentHandler strips the
        ' surrounding quotes and keeps the | list as typed.
        Assert.Equal(0, mRun.Run($"/Path:""{mRun.Item("a")}|{mRun.Item("b")}"""))

        Assert.False(Directory.Exists(Path.GetDirectoryName(lOldA)))
        Assert.True(Directory.Exists(mRun.Item("a")))
        Assert.False(File.Exists(lOldB))
        Assert.True(File.Exists(lNewB))
    End Sub

    <Fact>
    Public Sub SubFolders_removes_only_the_empty_subfolders()
        Directory.CreateDirectory(mRun.Item("a/empty"))
        Directory.CreateDirectory(mRun.Item("b/empty"))
        ' The file in a/full is old, yet /SubFolders alone is expected to leave it, so a/full
        ' still has content and stays.
        Dim lFull As String = mRun.MakeFile("a/full/old.txt", 5)
        Dim lOld As String = mRun.MakeFile("a/old.txt", 5)

        Assert.Equal(0, mRun.Run($"/SubFolders:""{mRun.Item("a")}|{mRun.Item("b")}"""))

        Assert.False(Directory.Exists(mRun.Item("a/empty")))
        Assert.False(Directory.Exists(mRun.Item("b/empty")))
        Assert.True(File.Exists(lFull))
        Assert.True(File.Exists(lOld))
        ' Only the two empty folders count: 2 folders and 0 files in the second event-log entry.
        Assert.StartsWith($"EraseTemp session information{vbLf}2 folders deleted, 0 files deleted", mRun.Events()(1))
    End Sub

    <Fact>
    Public Sub Days_FilesToKeep_and_KeepReadOnly_keep_their_files()
        ' With /Days:3, old.txt (10 days) is expected to go; accessed.txt was written 10 days ago
        ' but read 2 days ago; readonly.txt is kept by /KeepReadOnly; and newest.txt (8 days) is
        ' the most recently written old file that /FilesToKeep:1 keeps.
        Dim lOld As String = mRun.MakeFile("a/old.txt", 10)
        Dim lAccessed As String = mRun.MakeFile("a/accessed.txt", 10)
        File.SetLastAccessTime(lAccessed, Now.AddDays(-2))
        Dim lReadOnly As String = mRun.MakeFile("a/readonly.txt", 10)
        File.SetAttributes(lReadOnly, FileAttributes.ReadOnly)
        Dim lNewest As String = mRun.MakeFile("a/newest.txt", 8)

        Assert.Equal(0, mRun.Run($"/Path:""{mRun.Item("a")}"" /Days:3 /FilesToKeep:1 /KeepReadOnly"))

        Assert.False(File.Exists(lOld))
        Assert.True(File.Exists(lAccessed))
        Assert.True(File.Exists(lReadOnly))
        Assert.True(File.Exists(lNewest))
    End Sub

    <Fact>
    Public Sub KeepFolders_NoSub_and_IgnoreLastAccessed_change_what_goes()
        Dim lInKeptFolder As String = mRun.MakeFile("b/sub/old.txt", 5)
        ' /KeepFolders is expected to delete the old file and leave its emptied folder b/sub in
        ' place.
        Assert.Equal(0, mRun.Run($"/Path:""{mRun.Item("b")}"" /KeepFolders"))
        Assert.False(File.Exists(lInKeptFolder))
        Assert.True(Directory.Exists(mRun.Item("b/sub")))

        Dim lAccessed As String = mRun.MakeFile("a/accessed.txt", 5)
        ' accessed.txt was written 5 days ago and read just now; it goes only because
        ' /IgnoreLastAccessed makes the program look at the write time alone.
        File.SetLastAccessTime(lAccessed, Now)
        Dim lSubOld As String = mRun.MakeFile("a/sub/old.txt", 5)
        ' /NoSub is expected to leave a/sub/old.txt even though it is old.
        Assert.Equal(0, mRun.Run($"/Path:""{mRun.Item("a")}"" /NoSub /IgnoreLastAccessed"))
        Assert.False(File.Exists(lAccessed))
        Assert.True(File.Exists(lSubOld))
    End Sub

    <Fact>
    Public Sub RegEx_deletes_only_matching_names_and_KeepRegEx_keeps_matching_names()
        Dim lMatch As String = mRun.MakeFile("a/old.TMP", 5)
        Dim lOther As String = mRun.MakeFile("a/old.txt", 5)
        Dim lKept As String = mRun.MakeFile("a/keep.tmp", 5)

        ' (?i) makes /RegEx ignore case, so old.TMP matches; keep.tmp matches both patterns and is
        ' kept, because DeleteFile applies KeepRegEx after the name mask has matched.
        Assert.Equal(0, mRun.Run($"/Path:""{mRun.Item("a")}"" /RegEx:""(?i)\.tmp$"" /KeepRegEx:""^keep"""))

        Assert.False(File.Exists(lMatch))
        Assert.True(File.Exists(lOther))
        Assert.True(File.Exists(lKept))
    End Sub

    <Fact>
    Public Sub Test_mode_deletes_nothing()
        Dim lOld As String = mRun.MakeFile("a/sub/old.txt", 5)

        Assert.Equal(0, mRun.Run($"/Path:""{mRun.Item("a")}"" /Test"))

        Assert.True(File.Exists(lOld))
        ' Test mode still counts what it would delete, 1 folder and 1 file, while the file stays
        ' on disk.
        Assert.Contains("1 folder deleted, 1 file deleted", mRun.Events()(1))
    End Sub

    <Fact>
    Public Sub Log_lists_each_deleted_file_and_a_later_run_adds_its_own_dated_lines()
        Dim lLog As String = mRun.Item("deleted.log")
        Dim lFirst As String = mRun.MakeFile("a/first.txt", 5)
        ' The first run writes lines without a date; the second must append to the same log rather
        ' than overwrite it.
        Assert.Equal(0, mRun.Run($"/Path:""{mRun.Item("a")}"" /Log:""{lLog}"""))
        Dim lSecond As String = mRun.MakeFile("a/second.txt", 5)
        Assert.Equal(0, mRun.Run($"/Path:""{mRun.Item("a")}"" /Log:""{lLog}"" /LogDate"))

        Dim lLines As String() = File.ReadAllLines(lLog)
        Assert.Equal(2, lLines.Length)
        Assert.Equal(lFirst, lLines(0))
        ' With /LogDate a line is "yyyy-MM-dd HH:mm:ss path", so its first 11 characters are the
        ' date and a space.
        Assert.Equal($"{Now:yyyy-MM-dd} ", lLines(1).Substring(0, 11))
        Assert.EndsWith(" " & lSecond, lLines(1))
    End Sub

    <Fact>
    Public Sub Hidden_output_still_counts_everything_in_the_session_summary()
        mRun.MakeFile("a/sub/old.txt", 5)
        mRun.MakeFile("a/old.txt", 5)
        mRun.MakeFile("a/new.txt", 0)

        Assert.Equal(0, mRun.Run($"/Path:""{mRun.Item("a")}"" /Silent /HideSkipped /HideDetails"))

        ' MakeFile writes each file's own relative name as its content: a/sub/old.txt is 13 bytes
        ' and a/old.txt is 9, giving 22 deleted; a/new.txt (9 bytes) is skipped. The entry before
        ' these two is left out of the check.
        Assert.Equal({$"EraseTemp session information{vbLf}1 folder deleted, 2 files deleted (22 bytes), 1 file skipped (9 bytes)", "EraseTemp ended"},
                     mRun.Events().Skip(1))
    End Sub

    <Fact>
    Public Sub NoClose_keeps_the_window_open_after_the_run()
        Directory.CreateDirectory(mRun.Item("a"))
        ' Start is used directly because Run would wait for an exit that /NoClose is expected to
        ' prevent.
        Using lProcess As Process = mRun.Start($"/NoDisclaimer /NoUpdateCheck /DelayClose:0 /NoClose /Path:""{mRun.Item("a")}""")
            ' This polls for up to 100 × 200 ms = 20 s until the run has logged its end.
            For lWait As Integer = 1 To 100
                If mRun.Events().Contains("EraseTemp ended") Then Exit For
                Threading.Thread.Sleep(200)
            Next
            ' If the process is still alive 3 s after the end was logged, the window stayed open,
            ' and it is then killed.
            Assert.False(lProcess.WaitForExit(3000))
            lProcess.Kill()
        End Using
    End Sub

    <Fact>
    Public Sub Help_shows_the_help_box_and_ends_without_running()
        Dim lOld As String = mRun.MakeFile("tmp/TEMP/old.tmp", 5)
        ' Without the switches that Run adds, /? alone should bring up the help box, whose button
        ' is titled OK.
        Using lProcess As Process = mRun.Start("/?")
            ProgramRun.Click("OK")
            Assert.Equal(0, ProgramRun.WaitForExit(lProcess))
        End Using
        Assert.True(File.Exists(lOld))
        ' No event-log entry at all: the help box appears before any session starts.
        Assert.Empty(mRun.Events())
    End Sub

    <Fact>
    Public Sub First_run_asks_No_ends_Yes_runs_in_test_mode_and_later_runs_do_not_ask()
        Dim lOld As String = mRun.MakeFile("a/old.txt", 5)
        ' The command line leaves out /NoDisclaimer, so the first-run question appears while this
        ' test's registry holds no FirstRun value.
        Dim lCommandLine As String = $"/NoUpdateCheck /DelayClose:0 /Path:""{mRun.Item("a")}"""
        Using lProcess As Process = mRun.Start(lCommandLine)
            ProgramRun.Click("No")
            ProgramRun.WaitForExit(lProcess)
        End Using
        ' Answering No ends the program before FirstRun is written, leaving a single event-log
        ' entry.
        Assert.Single(mRun.Events())

        Using lProcess As Process = mRun.Start(lCommandLine)
            ProgramRun.Click("Yes")
            ' Stays open; the registry is written out within a few seconds.
            Assert.False(lProcess.WaitForExit(5000))
            lProcess.Kill()
        End Using
        ' After Yes the run is expected to be in test mode, so the old file survives.
        Assert.True(File.Exists(lOld))

        ' FirstRun is now stored in this test's registry, so no question appears and the run
        ' deletes the file.
        Using lProcess As Process = mRun.Start(lCommandLine)
            Assert.Equal(0, ProgramRun.WaitForExit(lProcess))
        End Using
        Assert.False(File.Exists(lOld))
    End Sub

    <Fact>
    Public Sub Monthly_update_check_tells_whether_a_newer_version_is_out_once_a_month()
        ' The parameterless constructor skips the first-run question; this check runs inside the
        ' test process and uses its own registry.
        Dim lVersionCheck As New VersionCheck
        Dim lTold As New List(Of String)
        AddHandler lVersionCheck.ShowInfo, Sub(pText) lTold.Add(pText)
        lVersionCheck.SetMonthlyVersionCheck(True)
        ' Removing LastVersionCheck makes the first ScheduleCheckNewVersion due, whatever earlier
        ' runs stored.
        RegUtilities.DeleteKeyValue("HKEY_CURRENT_USER\Software\ElraVan\EraseTemp", "LastVersionCheck")

        Using lServer As New HttpListener
            lServer.Prefixes.Add("http://127.0.0.1:8732/")
            lServer.Start()
            ' The listener answers the single request the first check makes, with version
            ' 99.0.0.0.
            Dim lAnswer = lServer.GetContextAsync().ContinueWith(
                Sub(t)
                    Dim lBody As Byte() = Text.Encoding.ASCII.GetBytes("99.0.0.0")
                    t.Result.Response.OutputStream.Write(lBody, 0, lBody.Length)
                    t.Result.Response.Close()
                End Sub)
            lVersionCheck.ScheduleCheckNewVersion()
            lAnswer.Wait()
        End Using
        ' LastVersionCheck was just set to now, within the last month, so this call returns
        ' without raising ShowInfo.
        lVersionCheck.ScheduleCheckNewVersion()
        ' This puts the setting back to off, the default that ScheduleCheckNewVersion assumes.
        lVersionCheck.SetMonthlyVersionCheck(False)

        ' Exactly one message is expected, from the first check.
        Assert.Equal({"A newer version of EraseTemp is available: V99.0.0.0 (this is V1.0.0.0)"}, lTold)
    End Sub

    <Fact>
    Public Sub Run_at_logon_value_is_added_found_and_removed()
        Const cRun As String = "HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Run"
        Assert.True(RegUtilities.SetKeyValue(cRun, "EraseTemp", """EraseTemp.exe"" /Minimized"))
        Assert.Equal("""EraseTemp.exe"" /Minimized", RegUtilities.GetKeyValue(cRun, "EraseTemp", String.Empty))
        ' DeleteKeyValue maps every hive other than HKEY_LOCAL_MACHINE to CurrentUser, which is
        ' the right hive here.
        Assert.True(RegUtilities.DeleteKeyValue(cRun, "EraseTemp"))
        ' Once the value is gone, GetKeyValue falls back to its default.
        Assert.Equal(String.Empty, RegUtilities.GetKeyValue(cRun, "EraseTemp", String.Empty))
    End Sub

    <Fact>
    Public Sub Errors_end_with_their_exit_code_and_delete_nothing()
        Dim lOld As String = mRun.MakeFile("tmp/TEMP/old.tmp", 5)

        ' An unknown switch, a word without a /, a non-numeric /Days and an empty /Log each end
        ' with exit code 2.
        Assert.Equal(2, mRun.Run("/Temp /Bogus"))
        Assert.Equal(2, mRun.Run("/Temp word"))
        Assert.Equal(2, mRun.Run("/Temp /Days:abc"))
        Assert.Equal(2, mRun.Run("/Temp /Log:"))
        ' With windir removed, where GetWindowsDir throws, the exit code is expected to be 1.
        Assert.Equal(1, mRun.Run("/Temp", pWindowsDir:=False))

        Assert.True(File.Exists(lOld))
        ' All five failed runs still log their end.
        Assert.Equal(5, mRun.Events().Count(Function(e) e = "EraseTemp ended"))
    End Sub
End Class
