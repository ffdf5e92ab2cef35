' Deletes files and folders under a root directory fixed at construction, and reports every
' outcome through events so that the caller's UI can show it. Each public entry point logs a
' header, hands off to a private worker that returns whether everything it looked at was removed,
' and then clears the status bar. EmptyFolder recurses depth-first: each subfolder is emptied
' before the current folder's files are handled, and a subfolder is deleted only if that inner
' pass reported success. The decision and the deletion for each file are left to mFu.DeleteFile,
' which receives the masks, the day count, the flags and the test-mode switch.
Imports System.IO
Imports System.Reflection
Imports Elravan.Common

Namespace ElraVan.EraseTemp
    Public Class EraseTree

#Region "Events"

        ''' <summary>
        ''' Carries every log line with its colour: black for plain information, blue for skipped
        ''' items, green for files kept by the count limit, and red for failures.
        ''' </summary>
        Public Delegate Sub FileTreeChangeEventHandler(ByVal pText As String, ByVal pColor As Color)
        Public Event FileTreeChange As FileTreeChangeEventHandler
        Public Delegate Sub UpdateStatusBarEventHandler(ByVal pText As String)
        Public Event UpdateStatusBar As UpdateStatusBarEventHandler
        Public Delegate Sub FolderDeletedEventHandler(ByVal pFolder As String)
        Public Event FolderDeleted As FolderDeletedEventHandler
        ''' <summary>
        ''' FileDeleted, FileSkipped and FileNotDeleted pass the file size along with the name, so
        ''' that a listener can total the bytes in each category.
        ''' </summary>
        Public Delegate Sub FileDeletedEventHandler(ByVal pFile As String, ByVal pSize As Long)
        Public Event FileDeleted As FileDeletedEventHandler
        Public Delegate Sub FileSkippedEventHandler(ByVal pFile As String, ByVal pSize As Long)
        Public Event FileSkipped As FileSkippedEventHandler
        Public Delegate Sub FileNotDeletedEventHandler(ByVal pFile As String, ByVal pSize As Long)
        Public Event FileNotDeleted As FileNotDeletedEventHandler

#End Region

#Region "FileDateComparer"

        ''' <summary>
        ''' Orders FileInfo objects by LastWriteTime, oldest first, so the newest files sort to the
        ''' end of the array. Both arguments must be FileInfo, or the casts throw.
        ''' </summary>
        Public Class FileDateComparer
            Implements IComparer
            Public Function Compare(ByVal pX As Object, ByVal pY As Object) As Integer Implements IComparer.Compare
                Dim xFile As FileInfo = CType(pX, FileInfo)
                Dim yFile As FileInfo = CType(pY, FileInfo)
                Return DateTime.Compare(xFile.LastWriteTime, yFile.LastWriteTime)
            End Function
        End Class

#End Region

#Region "Constructors"

        ''' <summary>
        ''' All three flags are fixed for the life of the instance, so the test-mode and
        ''' hide-skipped choices apply to every operation run through it.
        ''' </summary>
        Private ReadOnly mSourceDir As String
        Private ReadOnly mTestMode As Boolean = False
        Private ReadOnly mHideSkipped As Boolean = False
        ''' <summary>
        ''' Holds a single FileUtilities instance that every file deletion shares. Its LastError,
        ''' Information and LastErrorDescription are read just after each DeleteFile call to explain
        ''' a failure.
        ''' </summary>
        Private ReadOnly mFu As FileUtilities

        Public Sub New(ByVal pSourceDir As String, ByVal pTestMode As Boolean, ByVal pHideSkipped As Boolean)
            mSourceDir = pSourceDir
            mTestMode = pTestMode
            mHideSkipped = pHideSkipped
            mFu = New FileUtilities
        End Sub

#End Region

#Region "Public"

        ''' <summary>
        ''' pFilesToKeep protects the newest files in each folder. pKeepFolders stops emptied
        ''' subfolders from being removed, and pRecurseSubdirectories limits the work to the root's
        ''' own files when it is False.
        ''' </summary>
        Public Sub EmptyFolder(ByVal pFileMask As String, ByVal pFileKeepMask As String, ByVal pDaysToKeep As Integer,
                               ByVal pFilesToKeep As Integer, ByVal pIgnoreLastAccessed As Boolean, ByVal pKeepFolders As Boolean,
                               ByVal pRecurseSubdirectories As Boolean, ByVal pKeepReadOnly As Boolean)

            SendInfo(String.Format("Delete everything in {0} older than {1} days", mSourceDir, pDaysToKeep))
            If mTestMode Then
                SendInfo("...NOT... I'm in test mode!")
            End If

            SendInfo(" ")

            ' The worker's Boolean result is discarded here, so a caller learns about skipped or
            ' failed items only from the events.
            Call pEmptyFolder(mSourceDir, pFileMask, pFileKeepMask, pDaysToKeep, pFilesToKeep, pIgnoreLastAccessed,
                              pKeepFolders, pRecurseSubdirectories, pKeepReadOnly)

            SendUpdateStatusBar("")

            SendInfo(" ")

        End Sub

        ''' <summary>
        ''' Passes empty masks to the full overload, so mFu.DeleteFile decides what an empty mask
        ''' means.
        ''' </summary>
        Public Sub RemoveOldFile(ByVal pDaysToKeep As Integer, ByVal pIgnoreLastAccessed As Boolean, ByVal pKeepReadOnly As Boolean)
            RemoveOldFile(String.Empty, String.Empty, pDaysToKeep, pIgnoreLastAccessed, pKeepReadOnly)
        End Sub

        ''' <summary>
        ''' Despite the folder-style wording of the header, mSourceDir is handed to pRemoveOldFile
        ''' as a single file path.
        ''' </summary>
        Public Sub RemoveOldFile(ByVal pFileMask As String, ByVal pFileKeepMask As String, ByVal pDaysToKeep As Integer,
                                 ByVal pIgnoreLastAccessed As Boolean, ByVal pKeepReadOnly As Boolean)

            SendInfo(String.Format("Deleting {0} if it's older than {1} days", mSourceDir, pDaysToKeep))
            If mTestMode Then
                SendInfo("...NOT... I'm in test mode!")
            End If

            SendInfo(" ")

            Call pRemoveOldFile(mSourceDir, pFileMask, pFileKeepMask, pDaysToKeep, pIgnoreLastAccessed, pKeepReadOnly)

            SendUpdateStatusBar("")

            SendInfo(" ")

        End Sub

        ''' <summary>
        ''' Works on only one level below mSourceDir. Subfolders deeper down are never examined.
        ''' </summary>
        Public Sub RemoveEmptySubFolders(ByVal pKeepReadOnly As Boolean)

            SendInfo(String.Format("Delete all folders in {0} not containing any files", mSourceDir))
            If mTestMode Then
                SendInfo("...NOT... I'm in test mode!")
            End If

            SendInfo(" ")

            Call pRemoveEmptySubFolders(mSourceDir, pKeepReadOnly)

            SendUpdateStatusBar("")

            SendInfo(" ")

        End Sub

        ''' <summary>
        ''' Returns True when the folder was deleted, or would have been in test mode. It returns
        ''' False for a rejected path, a protected read-only folder, or any exception, and each case
        ''' is logged.
        ''' </summary>
        Public Function DeleteFolder(ByVal pPath As String, ByVal pKeepReadOnly As Boolean) As Boolean
            Try
                ' Rejects only a blank path or a bare slash or backslash. Any other path,
                ' including a drive root, gets through.
                If Trim(pPath) = "" Or Trim(pPath) = "\" Or Trim(pPath) = "/" Then
                    SendInfo(String.Format("Illegal Dir: '{0}'", pPath))
                    Return False
                End If

                Dim xDi As New DirectoryInfo(pPath)
                ' A read-only folder under pKeepReadOnly is refused before the test-mode check, so
                ' test runs report it in the same way as real ones.
                If pKeepReadOnly Then
                    If (xDi.Attributes And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                        If Not mHideSkipped Then
                            SendInfo(String.Format("Folder {0} read only", pPath), Color.Blue)
                        End If
                        Return False
                    End If
                End If

                If Not mTestMode Then
                    If (xDi.Attributes And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                        ' Clears only the ReadOnly bit and keeps the other attributes, so that
                        ' Delete is not blocked by the attribute.
                        xDi.Attributes = xDi.Attributes And Not FileAttributes.ReadOnly
                    End If
                    ' DirectoryInfo.Delete without the recursive flag removes only an empty
                    ' directory. A folder that still holds anything throws, and the Catch below
                    ' turns that into a False result.
                    xDi.Delete()
                End If
                If mTestMode Then
                    SendInfo(String.Format("Folder {0} (not)deleted", pPath))
                Else
                    SendInfo(String.Format("Folder {0} deleted", pPath))
                End If

                Return True
            Catch xEx As Exception
                Dim xThisMethod As String = String.Format("{0}.{1}", Me.GetType().FullName,
                                                          MethodBase.GetCurrentMethod.Name)
                Dim xMsg As String = String.Format("{0}: {1}", xThisMethod, xEx.Message)
                SendInfo(String.Format("Failed to delete folder {0}", pPath), Color.Red)
                Return False
            End Try
        End Function

#End Region

#Region "Private"

        ''' <summary>
        ''' Returns True only if nothing in pPath was skipped, saved or left undeleted. The caller
        ''' uses that result to decide whether this folder is now empty enough to delete. A path
        ''' that does not exist also returns True, because xRet is never cleared on that branch.
        ''' </summary>
        Private Function pEmptyFolder(ByVal pPath As String, ByVal pFileMask As String, ByVal pFileKeepMask As String,
                                       ByVal pDaysToKeep As Integer, ByVal pFilesToKeep As Integer, ByVal pIgnoreLastAccessed As Boolean,
                                       ByVal pKeepFolders As Boolean, ByVal pRecurseSubdirectories As Boolean,
                                       ByVal pKeepReadOnly As Boolean) As Boolean
            Dim xMethodName As String
            ' Records the current phase so the error messages can say whether the folder walk or
            ' the file walk failed.
            Dim xAction As String = String.Empty
            Dim xRet As Boolean = True

            Try
                If Trim(pPath) = "" Or Trim(pPath) = "\" Or Trim(pPath) = "/" Then
                    SendInfo(String.Format("Illegal Dir: '{0}'", pPath))
                    Return False
                End If

                Dim xDi As New DirectoryInfo(pPath)
                If xDi.Exists Then

                    If pRecurseSubdirectories Then
                        xAction = "Process folders"
                        For Each xDirFound As DirectoryInfo In xDi.GetDirectories
                            ' Lets the UI thread process messages during long walks. Event
                            ' handlers can therefore run between items while this method is still
                            ' on the stack.
                            Application.DoEvents()
                            ' Recursion comes before the file loop, so the deepest folders are
                            ' emptied and removed first, and each parent sees the final result of
                            ' its children.
                            If pEmptyFolder(xDirFound.FullName, pFileMask, pFileKeepMask, pDaysToKeep, pFilesToKeep,
                                            pIgnoreLastAccessed, pKeepFolders, pRecurseSubdirectories, pKeepReadOnly) Then
                                If Not pKeepFolders Then
                                    ' If a subfolder deletion fails, the parent is marked as not
                                    ' fully emptied, which in turn keeps the parent folder itself
                                    ' from being deleted.
                                    If DeleteFolder(xDirFound.FullName, pKeepReadOnly) Then
                                        RaiseEvent FolderDeleted(xDirFound.FullName)
                                    Else
                                        xRet = False
                                    End If
                                End If
                            Else
                                ' A subfolder that could not be fully emptied makes this folder
                                ' incomplete as well, so the failure spreads to every ancestor.
                                xRet = False
                                If Not mHideSkipped Then
                                    SendInfo(String.Format("Folder {0} skipped", xDirFound.FullName), Color.Blue)
                                End If
                            End If
                        Next
                    End If

                    xAction = "Process files"
                    SendUpdateStatusBar(pPath)
                    Application.DoEvents()

                    Dim xAFiles() As FileInfo = xDi.GetFiles()
                    ' Sorting oldest first means the candidates for deletion come before the
                    ' newest files, which are protected.
                    Array.Sort(xAFiles, New FileDateComparer)
                    ' Counts how many of the oldest files may be offered for deletion. For
                    ' example, 5 files with pFilesToKeep = 2 give xSave = 3: the three oldest go
                    ' to DeleteFile and the two newest are reported as saved. With pFilesToKeep =
                    ' 0, all five are offered, and Math.Max stops the count from going negative
                    ' when fewer files exist than are kept.
                    Dim xSave As Integer = Math.Max(xAFiles.Length - pFilesToKeep, 0)

                    For Each xFile As FileInfo In xAFiles
                        Application.DoEvents()
                        Dim xFileName As String = xFile.FullName
                        Dim xFileSize As Long = xFile.Length
                        ' Once the budget runs out, every remaining (newer) file is kept, and it
                        ' also counts as something left behind.
                        If xSave = 0 Then
                            xRet = False
                            SendInfo(String.Format("File {0} saved", xFileName), Color.Green)
                            RaiseEvent FileSkipped(xFileName, xFileSize)
                        Else
                            If mFu.DeleteFile(xFileName, pFileMask, pFileKeepMask, pDaysToKeep, pIgnoreLastAccessed, mTestMode, pKeepReadOnly) Then
                                If mTestMode Then
                                    SendInfo(String.Format("File {0} (not)deleted", xFileName))
                                    ' In test mode the FileDeleted listener gets the name with a
                                    ' "(not)deleted" suffix, so listeners can tell simulated
                                    ' deletions from real ones.
                                    RaiseEvent FileDeleted(String.Format("{0} (not)deleted", xFileName), xFileSize)
                                Else
                                    SendInfo(String.Format("File {0} deleted", xFileName))
                                    RaiseEvent FileDeleted(xFileName, xFileSize)
                                End If
                            Else
                                xRet = False
                                ' A False result with no LastError is treated as a deliberate
                                ' skip, such as a mask, age or read-only rule, and is shown in
                                ' blue. A set LastError is treated as a real failure and is shown
                                ' in red.
                                If mFu.LastError Is Nothing Then
                                    Dim xAdd As String
                                    If mFu.Information <> "" Then
                                        xAdd = String.Format(" ({0})", mFu.Information)
                                    Else
                                        xAdd = ""
                                    End If
                                    If Not mHideSkipped Then
                                        SendInfo(String.Format("File {0} skipped{1}", xFileName, xAdd), Color.Blue)
                                    End If
                                    RaiseEvent FileSkipped(xFileName, xFileSize)
                                Else
                                    Dim xAdd As String
                                    If mFu.LastErrorDescription <> "" Then
                                        xAdd = String.Format(" ({0})", mFu.LastErrorDescription)
                                    Else
                                        xAdd = ""
                                    End If
                                    SendInfo(String.Format("File {0} not deleted{1}", xFileName, xAdd), Color.Red)
                                    RaiseEvent FileNotDeleted(xFileName, xFileSize)
                                End If
                            End If
                            ' The budget goes down for every file offered, not only for the ones
                            ' deleted. An old file that is skipped still uses up one slot, so the
                            ' last xSave-th newest files stay protected no matter what.
                            xSave = xSave - 1
                        End If
                    Next

                Else
                    SendInfo(String.Format("Folder {0} does not exist", pPath))
                End If

                Return xRet
            Catch xEx As UnauthorizedAccessException
                Try
                    SendInfo(xEx.Message, Color.Red)
                Catch
                End Try
                Return False
            Catch xEx As Exception
                Try
                    ' Maps three VB runtime error numbers to the short messages shown. Any other
                    ' error is logged with the type and method name.
                    Select Case Err.Number
                        Case 53
                            SendInfo(String.Format("File not found ({0}) ({1})", pPath, xAction), Color.Red)
                        Case 70
                            SendInfo(String.Format("Permission denied ({0})", pPath), Color.Red)
                        Case 76
                            SendInfo(String.Format("Path not found ({0}) ({1})", pPath, xAction), Color.Red)
                        Case Else
                            xMethodName = String.Format("{0}.{1}", Me.GetType().FullName,
                                                        MethodBase.GetCurrentMethod.Name)
                            Dim xMsg As String = String.Format("{0}: {1}", xMethodName, xEx.Message)
                            SendInfo(xMsg, Color.Red)
                    End Select
                Catch
                End Try
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Returns False if any direct subfolder contains files. The result of DeleteFolder is
        ''' ignored, so a subfolder that fails to delete does not affect the return value.
        ''' </summary>
        Private Function pRemoveEmptySubFolders(ByVal pPath As String, ByVal pKeepReadOnly As Boolean) As Boolean
            Dim xMethodName As String
            Dim xRet As Boolean = True
            Try
                If Trim(pPath) = "" Or Trim(pPath) = "\" Or Trim(pPath) = "/" Then
                    SendInfo(String.Format("Illegal Dir: '{0}'", pPath))
                    Return False
                End If

                Dim xDi As New DirectoryInfo(pPath)
                If xDi.Exists Then
                    For Each xDirFound As DirectoryInfo In xDi.GetDirectories
                        Application.DoEvents()
                        ' Counts only the files directly inside the subfolder. A subfolder that
                        ' holds nothing but further folders passes this test, and its
                        ' non-recursive delete then throws and is logged by DeleteFolder as a
                        ' failure.
                        If xDirFound.GetFiles.Length = 0 Then
                            DeleteFolder(xDirFound.FullName, pKeepReadOnly)
                        Else
                            xRet = False
                            If Not mHideSkipped Then
                                SendInfo(String.Format("Folder {0} skipped", xDirFound.FullName), Color.Blue)
                            End If
                        End If
                    Next

                Else
                    SendInfo(String.Format("Folder {0} does not exist", pPath))
                End If

                Return xRet
            Catch xEx As Exception
                ' Checks the runtime error number that is labelled "Permission denied" in
                ' pEmptyFolder.
                If Err.Number = 70 Then
                    SendInfo(String.Format("Permission denied ({0})", pPath), Color.Red)
                Else
                    xMethodName = String.Format("{0}.{1}", Me.GetType().FullName,
                                                MethodBase.GetCurrentMethod.Name)
                    Dim xMsg As String = String.Format("{0}: {1}", xMethodName, xEx.Message)
                    SendInfo(xMsg, Color.Red)
                End If
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Handles one file. The per-file rules are still applied by mFu.DeleteFile, so an existing
        ''' file can be left in place, and it is then reported as "not deleted" without the reason
        ''' that pEmptyFolder gives.
        ''' </summary>
        Private Function pRemoveOldFile(ByVal pFileName As String, ByVal pFileMask As String, ByVal pFileKeepMask As String,
                                        ByVal pDaysToKeep As Integer, ByVal pIgnoreLastAccessed As Boolean, ByVal pKeepReadOnly As Boolean) As Boolean
            Dim xMethodName As String
            Dim xRet As Boolean = True
            Try
                If Trim(pFileName) = "" Or Trim(pFileName) = "\" Or Trim(pFileName) = "/" Then
                    SendInfo(String.Format("Illegal File: '{0}'", pFileName))
                    Return False
                End If

                Dim xFi As New FileInfo(pFileName)
                If xFi.Exists Then
                    If mFu.DeleteFile(pFileName, pFileMask, pFileKeepMask, pDaysToKeep, pIgnoreLastAccessed, mTestMode, pKeepReadOnly) Then
                        If mTestMode Then
                            SendInfo(String.Format("File {0} (not)deleted", pFileName))
                        Else
                            SendInfo(String.Format("File {0} deleted", pFileName))
                        End If
                    Else
                        xRet = False
                        SendInfo(String.Format("File {0} not deleted", pFileName))
                    End If
                Else
                    SendInfo(String.Format("File {0} does not exist", pFileName))
                End If

                Return xRet
            Catch xEx As Exception
                xMethodName = String.Format("{0}.{1}", Me.GetType().FullName,
                                            MethodBase.GetCurrentMethod.Name)
                Dim xMsg As String = String.Format("{0}: {1}", xMethodName, xEx.Message)
                SendInfo(xMsg, Color.Red)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Plain informational messages default to black.
        ''' </summary>
        Private Sub SendInfo(ByVal pText As String)
            Try
                SendInfo(pText, Color.Black)
            Catch
            End Try
        End Sub

        Private Sub SendInfo(ByVal pText As String, ByVal pColor As Color)
            Try
                ' Swallows exceptions thrown by event handlers, so a failing listener cannot abort
                ' a deletion walk halfway through.
                RaiseEvent FileTreeChange(pText, pColor)
            Catch
            End Try
        End Sub

        Private Sub SendUpdateStatusBar(ByVal pText As String)
            Try
                ' An empty string clears the status bar at the end of each public operation.
                RaiseEvent UpdateStatusBar(pText)
            Catch
            End Try
        End Sub

#End Region

    End Class
End Namespace
