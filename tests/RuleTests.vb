Imports System.IO
Imports ElraVan.Common
Imports Xunit

''' <summary>
''' The rules the jobs rest on: the command-line forms, the refused folders and the keep rules of
''' FileUtilities.DeleteFile.
''' </summary>
Public Class RuleTests
    ''' <summary>
    ''' Each test gets its own scratch folder and its own FileUtilities instance.
    ''' </summary>
    Private ReadOnly mRun As New ProgramRun
    Private ReadOnly mFU As New FileUtilities

    <Fact>
    Public Sub Switches_are_read_in_any_case_with_colon_or_equals_and_quoted_values_with_spaces()
        ' Both files are written now, so /DAYS:0 sets the cut-off to the moment of the check and
        ' neither file is newer than it.
        Dim lOld As String = mRun.MakeFile("a x/old.txt", 0)
        Dim lKept As String = mRun.MakeFile("a x/keep me.txt", 0)

        ' The lower-case name, = as separator, mixed case and quoted values with spaces all reach
        ' the program as one argument each.
        Assert.Equal(0, mRun.Run($"/path=""{mRun.Item("a x")}"" /DAYS:0 /keepRegex:""^keep me"""))

        Assert.False(File.Exists(lOld))
        Assert.True(File.Exists(lKept))
    End Sub

    <Fact>
    Public Sub Root_Windows_missing_and_wrongly_named_temp_folders_are_refused()
        Dim lOld As String = mRun.MakeFile("win/old.txt", 5)

        Assert.Equal(2, mRun.Run("/Path:/"))
        Assert.Equal(2, mRun.Run($"/Path:""{mRun.Item("win")}"""))
        Assert.Equal(2, mRun.Run($"/Path:""{mRun.Item("missing")}"""))
        ' The temp folder is now named win instead of TEMP; GetTempDir strips the trailing
        ' separator so that last name can be checked.
        mRun.TempDir = mRun.Item("win")
        Assert.Equal(2, mRun.Run("/Temp"))

        Assert.True(File.Exists(lOld))
    End Sub

    <Fact>
    Public Sub DeleteFile_keeps_files_written_or_accessed_within_the_days_to_keep()
        Dim lFile As String = mRun.MakeFile("a.txt", 2)

        ' Written 2 days ago with 3 days to keep: declined with a reason, which is not an error.
        Assert.False(mFU.DeleteFile(lFile, "", "", 3, False, False, False))
        Assert.Null(mFU.LastError)
        Assert.NotEmpty(mFU.Information)
        File.SetLastAccessTime(lFile, Now)
        ' The write time of 2 days passes the 1-day rule, but an access just now still keeps the
        ' file.
        Assert.False(mFU.DeleteFile(lFile, "", "", 1, False, False, False))
        Assert.True(File.Exists(lFile))
        Assert.True(mFU.DeleteFile(lFile, "", "", 1, True, False, False))
        Assert.False(File.Exists(lFile))
        ' With 0 days the cut-off is the moment of the call, later than the file's write time, so
        ' a brand-new file goes.
        Assert.True(mFU.DeleteFile(mRun.MakeFile("b.txt", 0), "", "", 0, True, False, False))
    End Sub

    <Fact>
    Public Sub DeleteFile_matches_the_masks_against_the_file_name()
        Dim lFile As String = mRun.MakeFile("Backup of a.doc", 5)

        ' Masks are matched against the name only; "^a" fails because the name starts with
        ' "Backup".
        Assert.False(mFU.DeleteFile(lFile, "^a", "", 1, False, False, False))
        Assert.False(mFU.DeleteFile(lFile, "", "\.doc$", 1, False, False, False))
        ' Regex matching is case-sensitive by default, so \.DOC$ misses .doc and does not keep the
        ' file.
        Assert.True(mFU.DeleteFile(lFile, "^Backup of", "\.DOC$", 1, False, False, False))
        Assert.False(File.Exists(lFile))
    End Sub

    <Fact>
    Public Sub DeleteFile_keeps_read_only_files_only_when_asked_and_touches_nothing_in_test_mode()
        Dim lFile As String = mRun.MakeFile("a.txt", 5)
        File.SetAttributes(lFile, FileAttributes.ReadOnly)

        Assert.False(mFU.DeleteFile(lFile, "", "", 1, False, False, True))
        ' Test mode returns True but leaves the read-only flag alone, as the next line checks.
        Assert.True(mFU.DeleteFile(lFile, "", "", 1, False, True, False))
        Assert.Equal(FileAttributes.ReadOnly, File.GetAttributes(lFile))
        Assert.True(mFU.DeleteFile(lFile, "", "", 1, False, False, False))
        Assert.False(File.Exists(lFile))
    End Sub

    <Fact>
    Public Sub DeleteFile_reports_a_failed_delete_and_clears_it_on_the_next_call()
        Dim lFolder As String = Path.GetDirectoryName(mRun.MakeFile("sub/a.txt", 5))
        ' The folder's times are set back 5 days so the age rules pass and the call reaches
        ' Delete, which is expected to fail on a folder.
        Directory.SetLastWriteTime(lFolder, Now.AddDays(-5))
        Directory.SetLastAccessTime(lFolder, Now.AddDays(-5))

        Assert.False(mFU.DeleteFile(lFolder, "", "", 1, False, False, False))
        Assert.NotNull(mFU.LastError)
        Assert.Equal(mFU.LastError.Message, mFU.LastErrorDescription)
        ' Mask "x" does not match "sub", so this call is declined, and the error left by the
        ' previous call is cleared at its start.
        Assert.False(mFU.DeleteFile(lFolder, "x", "", 1, False, False, False))
        Assert.Null(mFU.LastError)
        Assert.Equal(String.Empty, mFU.LastErrorDescription)
    End Sub
End Class
