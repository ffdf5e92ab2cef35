' Walks a folder tree under a root path and removes files and folders by age, file masks and a
' keep-count, reporting progress only by raising events. Each public entry point announces the
' action, runs a private worker on the stored root, then clears the status bar. The recursive
' EmptyFolder works depth-first: it sorts each folder's files oldest-first and passes the oldest
' ones beyond the keep-count to DeleteFile. DeleteFile lets FileUtilities decide and delete, then
' turns the outcome into a deleted, skipped or not-deleted event. A subfolder is removed only
' after its own pass reports that everything inside was cleared, and test mode, fixed at
' construction, is passed down to every step.
Imports System.IO

Namespace ElraVan.EraseTemp.Erasing
Public Class EraseTree
    Private ReadOnly mSourceDir As String
    ''' <summary>
    ''' Set only by the constructor. When True, DeleteFolder leaves folders on disk, the flag is
    ''' passed on to FileUtilities for files, and messages read "(not)deleted".
    ''' </summary>
    Private ReadOnly mTestMode As Boolean = False
    ''' <summary>
    ''' Suppresses only the blue "skipped" and "read only" messages. FileSkipped events are still
    ''' raised, and the green "saved" message for kept files is shown regardless.
    ''' </summary>
    Private ReadOnly mHideSkipped As Boolean = False
    Private ReadOnly mFu As ElraVan.Common.FileUtilities

    Public Sub New(pSourceDir As String, pTestMode As Boolean, pHideSkipped As Boolean)
        mSourceDir = pSourceDir
        mTestMode = pTestMode
        mHideSkipped = pHideSkipped
        mFu = New ElraVan.Common.FileUtilities
    End Sub

    Public Event FileTreeChange(pText As String, pColor As Color)
    Public Event UpdateStatusBar(pText As String)

    Public Event FolderDeleted(pFolder As String)
    Public Event FileDeleted(pFile As String, pSize As Long)
    Public Event FileSkipped(pFile As String, pSize As Long)
    Public Event FileNotDeleted(pFile As String, pSize As Long)

    Public Sub EmptyFolder(pFileMask As String, pFileKeepMask As String, pDaysToKeep As Integer, pFilesToKeep As Integer,
                           pIgnoreLastAccessed As Boolean, pKeepFolders As Boolean, pRecurseSubdirectories As Boolean,
                           pKeepReadOnly As Boolean)

        ' Writes an announcement, runs the recursive pass from the root, and then clears the
        ' status bar that the pass set to each folder it visited.
        SendInfo($"Delete everything in {mSourceDir} older than {pDaysToKeep} days")
        If mTestMode Then SendInfo("...NOT... I'm in test mode!")
        SendInfo(" ")
        EmptyFolder(mSourceDir, pFileMask, pFileKeepMask, pDaysToKeep, pFilesToKeep, pIgnoreLastAccessed, pKeepFolders,
                    pRecurseSubdirectories, pKeepReadOnly)
        SendUpdateStatusBar(String.Empty)
        SendInfo(" ")
    End Sub

    Public Sub RemoveOldFile(pDaysToKeep As Integer, pIgnoreLastAccessed As Boolean, pKeepReadOnly As Boolean)
        ' Passes empty strings for both masks; how FileUtilities reads an empty mask is decided
        ' there.
        RemoveOldFile(String.Empty, String.Empty, pDaysToKeep, pIgnoreLastAccessed, pKeepReadOnly)
    End Sub

    Public Sub RemoveOldFile(pFileMask As String, pFileKeepMask As String, pDaysToKeep As Integer, pIgnoreLastAccessed As Boolean, pKeepReadOnly As Boolean)
        SendInfo($"Deleting {mSourceDir} if it's older than {pDaysToKeep} days")
        If mTestMode Then SendInfo("...NOT... I'm in test mode!")
        SendInfo(" ")
        ' The stored root is treated here as a single file path, not as a folder.
        RemoveOldFile(mSourceDir, pFileMask, pFileKeepMask, pDaysToKeep, pIgnoreLastAccessed, pKeepReadOnly)
        SendUpdateStatusBar(String.Empty)
        SendInfo(" ")
    End Sub

    Public Sub RemoveEmptySubFolders(pKeepReadOnly As Boolean)
        SendInfo($"Delete all folders in {mSourceDir} not containing any files")
        If mTestMode Then SendInfo("...NOT... I'm in test mode!")
        SendInfo(" ")
        ' Only the root's direct subfolders are examined; the pass does not recurse.
        RemoveEmptySubFolders(mSourceDir, pKeepReadOnly)
        SendUpdateStatusBar(String.Empty)
        SendInfo(" ")
    End Sub

    Public Function DeleteFolder(pPath As String, pKeepReadOnly As Boolean) As Boolean

        Try

            ' Rejects empty input and the bare separators "\" and "/". Only these literal forms
            ' are checked.
            If (String.IsNullOrWhiteSpace(pPath) OrElse Trim(pPath) = "\" OrElse Trim(pPath) = "/") Then
                SendInfo($"Illegal Dir: '{pPath}'")
                Return False
            End If

            Dim dir As DirectoryInfo = New DirectoryInfo(pPath)
            ' With pKeepReadOnly, a read-only folder is reported and left alone. Without it, the
            ' attribute is cleared before the delete so it does not block the removal.
            If pKeepReadOnly Then
                If (dir.Attributes And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                    If Not mHideSkipped Then SendInfo($"Folder {pPath} read only", Color.Blue)
                    Return False
                End If
            End If

            If Not mTestMode Then
                If (dir.Attributes And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then dir.Attributes = (dir.Attributes And Not FileAttributes.ReadOnly)
                ' DirectoryInfo.Delete without arguments is non-recursive, so a folder that still
                ' holds files or subfolders throws. The Catch below reports this and returns
                ' False.
                dir.Delete()
            End If

            ' In test mode nothing above touched the disk, but True is still returned, so callers
            ' raise FolderDeleted as if the folder had gone.
            If mTestMode Then
                SendInfo($"Folder {pPath} (not)deleted")
            Else
                SendInfo($"Folder {pPath} deleted")
            End If

            Return True
        Catch ex As Exception
            SendInfo($"Failed to delete folder {pPath}", Color.Red)
            Return False
        End Try

    End Function


    Private Function EmptyFolder(pPath As String,
                                 pFileMask As String,
                                 pFileKeepMask As String,
                                 pDaysToKeep As Integer,
                                 pFilesToKeep As Integer,
                                 pIgnoreLastAccessed As Boolean,
                                 pKeepFolders As Boolean,
                                 pRecurseSubdirectories As Boolean,
                                 pKeepReadOnly As Boolean) As Boolean

        ' Stays True only if every subfolder was fully cleared (and removed, unless folders are
        ' kept) and every file in this folder was deleted. The caller uses this to decide whether
        ' this folder may itself be deleted.
        Dim lResult As Boolean = True

        Try

            If (String.IsNullOrWhiteSpace(pPath) OrElse Trim(pPath) = "\" OrElse Trim(pPath) = "/") Then
                SendInfo($"Illegal Dir: '{pPath}'")
                Return False
            End If

            Dim dir As DirectoryInfo = New DirectoryInfo(pPath)

            If dir.Exists Then

                If pRecurseSubdirectories Then
                    Dim dirs As DirectoryInfo() = dir.GetDirectories()
                    For Each d As DirectoryInfo In dirs
                        ' Depth-first: a subfolder is deleted only when its own recursive call
                        ' reports that it was completely emptied. Any skip or failure below marks
                        ' this level False too.
                        If EmptyFolder(d.FullName,
                                       pFileMask,
                                       pFileKeepMask,
                                       pDaysToKeep,
                                       pFilesToKeep,
                                       pIgnoreLastAccessed,
                                       pKeepFolders,
                                       pRecurseSubdirectories,
                                       pKeepReadOnly) Then


                            If Not pKeepFolders Then
                                If DeleteFolder(d.FullName, pKeepReadOnly) Then
                                    RaiseEvent FolderDeleted(d.FullName)
                                Else
                                    lResult = False
                                End If
                            End If

                        Else
                            lResult = False
                            If Not mHideSkipped Then SendInfo($"Folder {d.FullName} skipped", Color.Blue)
                        End If
                    Next
                End If

                SendUpdateStatusBar(pPath)
                Dim files As FileInfo() = dir.GetFiles

                ' FileDateComparer orders by LastWriteTime ascending, so the oldest files come
                ' first and the newest end up at the tail.
                Array.Sort(files, New FileDateComparer)

                ' Counts how many of the oldest files may be offered for deletion. With 10 files
                ' and pFilesToKeep 3, the count is 7: the 7 oldest go to DeleteFile and the 3
                ' newest are saved. With 2 files and 3 to keep, Math.Max clamps the count to 0 and
                ' both files are saved.
                Dim lDeletableFileCount As Integer = Math.Max((files.Length - pFilesToKeep), 0)

                For Each f As FileInfo In files

                    Dim lFile As String = f.FullName
                    Dim lLength As Long = f.Length

                    ' Once the count reaches zero, every remaining (newer) file is kept. Keeping
                    ' it still makes the folder count as not emptied.
                    If lDeletableFileCount = 0 Then
                        lResult = False
                        SendInfo($"File {lFile} saved", Color.Green)
                        RaiseEvent FileSkipped(lFile, lLength)
                    Else
                        If Not DeleteFile(lFile,
                                          pFileMask,
                                          pFileKeepMask,
                                          pDaysToKeep,
                                          pIgnoreLastAccessed,
                                          pKeepReadOnly,
                                          lLength) Then
                            lResult = False
                        End If
                        ' Decremented whether or not DeleteFile succeeded, so an old file that the
                        ' masks or age rules reject still uses up one of the deletable slots.
                        lDeletableFileCount -= 1
                    End If

                Next

            Else
                SendInfo($"Folder {pPath} does not exist")
            End If

            Return lResult
        Catch ex As UnauthorizedAccessException

            Try
                SendInfo(ex.Message, Color.Red)
            Catch
            End Try

            Return False
        Catch ex As Exception

            Try
                Dim lErrorText As String = $"{Me.GetType.FullName}.{System.Reflection.MethodInfo.GetCurrentMethod.Name}: {ex.Message}"
                SendInfo(lErrorText, Color.Red)
            Catch
            End Try

            Return False
        End Try

    End Function

    Private Function RemoveEmptySubFolders(pPath As String, pKeepReadOnly As Boolean) As Boolean
        Dim lResult As Boolean = True

        Try

            If (String.IsNullOrWhiteSpace(pPath) OrElse Trim(pPath) = "\" OrElse Trim(pPath) = "/") Then
                SendInfo($"Illegal Dir: '{pPath}'")
                Return False
            End If

            Dim dir As DirectoryInfo = New DirectoryInfo(pPath)
            If dir.Exists Then

                Dim dirs As DirectoryInfo() = dir.GetDirectories()
                For Each d As DirectoryInfo In dirs

                    ' Checks only files directly inside the subfolder. A subfolder holding only
                    ' subfolders passes this test, but the non-recursive delete then fails.
                    If d.GetFiles.Length = 0 Then
                        ' A failed delete here does not clear lResult; only subfolders that still
                        ' hold files make the result False.
                        If DeleteFolder(d.FullName, pKeepReadOnly) Then RaiseEvent FolderDeleted(d.FullName)
                    Else
                        lResult = False
                        If Not mHideSkipped Then SendInfo($"Folder {d.FullName} skipped", Color.Blue)
                    End If

                Next
            Else
                SendInfo($"Folder {pPath} does not exist")
            End If
            Return lResult
        Catch ex As Exception
            Dim lErrorText As String = $"{Me.GetType.FullName}.{System.Reflection.MethodInfo.GetCurrentMethod.Name}: {ex.Message}"
            SendInfo(lErrorText, Color.Red)
            Return False
        End Try

    End Function


    Private Function RemoveOldFile(pFileName As String, pFileMask As String, pFileKeepMask As String,
                                   pDaysToKeep As Integer, pIgnoreLastAccessed As Boolean, pKeepReadOnly As Boolean) As Boolean
        Dim lResult As Boolean = True

        Try

            If (String.IsNullOrWhiteSpace(pFileName) OrElse Trim(pFileName) = "\" OrElse Trim(pFileName) = "/") Then
                SendInfo($"Illegal File: '{pFileName}'")
                Return False
            End If

            Dim file As FileInfo = New FileInfo(pFileName)
            ' A missing file is reported, but the result stays True.
            If file.Exists Then
                If Not DeleteFile(pFileName, pFileMask,
                                  pFileKeepMask, pDaysToKeep,
                                  pIgnoreLastAccessed, pKeepReadOnly, file.Length) Then lResult = False
            Else
                SendInfo($"File {pFileName} does not exist")
            End If

            Return lResult
        Catch ex As Exception
            Dim lErrorText As String = $"{Me.GetType.FullName}.{System.Reflection.MethodInfo.GetCurrentMethod.Name}: {ex.Message}"
            SendInfo(lErrorText, Color.Red)
            Return False
        End Try

    End Function

    Private Function DeleteFile(pFilePath As String,
                                pFileMask As String,
                                pFileKeepMask As String,
                                pDaysToKeep As Integer,
                                pIgnoreLastAccessed As Boolean,
                                pKeepReadOnly As Boolean, pFileLength As Long) As Boolean

        ' FileUtilities receives the masks, the age limit, test mode and the read-only choice, and
        ' its return value alone decides the outcome. Its LastError then separates a deliberate
        ' skip from a failure.
        If mFu.DeleteFile(pFilePath, pFileMask, pFileKeepMask, pDaysToKeep, pIgnoreLastAccessed, mTestMode, pKeepReadOnly) Then
            If mTestMode Then
                SendInfo($"File {pFilePath} (not)deleted")
                ' In test mode the reported path carries a "(not)deleted" suffix, so listeners can
                ' tell that the size was counted but the file remains.
                RaiseEvent FileDeleted($"{pFilePath} (not)deleted", pFileLength)
            Else
                SendInfo($"File {pFilePath} deleted")
                RaiseEvent FileDeleted(pFilePath, pFileLength)
            End If

            Return True
        Else


            Dim err As String
            ' No error means FileUtilities chose not to delete the file; its Information text, if
            ' any, is added to the message as the reason.
            If mFu.LastError Is Nothing Then
                If Not String.IsNullOrEmpty(mFu.Information) Then err = $" ({mFu.Information})" Else err = String.Empty
                If Not mHideSkipped Then SendInfo($"File {pFilePath} skipped{err}", Color.Blue)
                RaiseEvent FileSkipped(pFilePath, pFileLength)
            Else
                If Not String.IsNullOrEmpty(mFu.LastErrorDescription) Then err = $" ({mFu.LastErrorDescription})" Else err = String.Empty
                SendInfo($"File {pFilePath} not deleted{err}", Color.Red)
                RaiseEvent FileNotDeleted(pFilePath, pFileLength)
            End If

            Return False

        End If
    End Function

    ''' <summary>
    ''' Defaults informational messages to black.
    ''' </summary>
    Private Sub SendInfo(pText As String)
        Try
            SendInfo(pText, Color.Black)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub SendInfo(pText As String, pColor As Color)
        Try
            ' An exception thrown by a subscriber's handler is swallowed here, so a faulty
            ' listener cannot interrupt the tree walk.
            RaiseEvent FileTreeChange(pText, pColor)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub SendUpdateStatusBar(pText As String)
        Try
            RaiseEvent UpdateStatusBar(pText)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Casts both arguments to FileInfo, so it works only on arrays of FileInfo, as produced by
    ''' GetFiles above.
    ''' </summary>
    Public Class FileDateComparer
        Implements IComparer

        Public Function Compare(pX As Object, pY As Object) As Integer Implements IComparer.Compare

            Dim x As FileInfo = CType(pX, FileInfo)
            Dim y As FileInfo = CType(pY, FileInfo)

            ' Ascending by last write time; modification time alone sets the keep order, never the
            ' last-access time.
            Return Date.Compare(x.LastWriteTime, y.LastWriteTime)
        End Function

    End Class


End Class
End Namespace
