' Runs a command-line cleanup job from the arguments held by the application's argument holder.
' Options are read into fields first. Each action argument then gets a fresh EraseTree that
' deletes files or folders. The EraseTree's events flow back into this class: they update running
' counters and the display, and when logging is on, each deleted file is written to the logger.
' Execute drives the whole run and ends with a summary. Dispose closes the logger.
Imports ElraVan.Common

Namespace ElraVan.EraseTemp
Class EraseEngine
  Implements IDisposable

  ''' <summary>
  ''' Argument names are compared in upper case against Argument.ArgumentName. Any name that is not
  ''' listed in AreAllArgumentsValid makes the whole run stop before anything is deleted.
  ''' </summary>
  Public Const cParameterTest As String = "TEST"
  Public Const cParameterPath As String = "PATH"
  Public Const cParameterTemp As String = "TEMP"
  Public Const cParameterDump As String = "DUMP"
  Public Const cParameterSubfolders As String = "SUBFOLDERS"

  ''' <summary>
  ''' These are option arguments. ParseArguments turns them into the fields below, and they apply to
  ''' every action, wherever they appear on the command line.
  ''' </summary>
  Public Const cParameterKeepfolders As String = "KEEPFOLDERS"
  Public Const cParameterNosub As String = "NOSUB"
  Public Const cParameterKeepreadonly As String = "KEEPREADONLY"
  Public Const cParameterHideskipped As String = "HIDESKIPPED"
  Public Const cParameterDays As String = "DAYS"
  Public Const cParameterFilestokeep As String = "FILESTOKEEP"
  Public Const cParameterIgnorelastaccessed As String = "IGNORELASTACCESSED"
  Public Const cParameterRegex As String = "REGEX"
  Public Const cParameterKeepregex As String = "KEEPREGEX"
  Public Const cParameterLog As String = "LOG"
  Public Const cParameterLogdate As String = "LOGDATE"
  Public Const cParameterSilent As String = "SILENT"
  Public Const cParameterMinimized As String = "MINIMIZED"
  Public Const cParameterNoclose As String = "NOCLOSE"
  Public Const cParameterNoupdatecheck As String = "NOUPDATECHECK"
  Public Const cParameterNodisclaimer As String = "NODISCLAIMER"
  ''' <summary>
  ''' ? and HELP, like SILENT, MINIMIZED, NOCLOSE and NODISCLAIMER, are accepted by validation but
  ''' not acted on in this class.
  ''' </summary>
  Public Const cParameterQuestion As String = "?"
  Public Const cParameterHelp As String = "HELP"

  Private ReadOnly mAppl As Application
  Private ReadOnly mDI As IDisplayInformation

  ''' <summary>
  ''' Replaced by a new EraseTree for each action. Because it is declared WithEvents, each
  ''' assignment moves the Handles subscriptions below to the new instance.
  ''' </summary>
  Private WithEvents mET As EraseTree
  Private ReadOnly mFU As New FileUtilities
  Private mLogger As Logger
  ''' <summary>
  ''' These flags only ever change from their defaults inside ParseArguments, and nothing resets
  ''' them afterwards.
  ''' </summary>
  Private mTestMode As Boolean = False
  Private mLog As Boolean = False
  Private mKeepFolders As Boolean = False
  Private mRecurseDirectories As Boolean = True
  Private mKeepReadOnly As Boolean = False
  Private mHideSkipped As Boolean = False
  Private mIgnoreLastAccessed As Boolean = False
  Private mNoUpdateCheck As Boolean = False

  Private mFilesToKeep As Integer
  Private mDaysToKeep As Integer
  Private mFileMask As String = String.Empty
  Private mFileKeepMask As String = String.Empty

  ''' <summary>
  ''' Running totals updated by the EraseTree event handlers across every action in one Execute.
  ''' They are never reset, so the summary covers all actions together.
  ''' </summary>
  Private mFoldersDeleted As Int64 = 0
  Private mFilesDeleted As Int64 = 0
  Private mFileSizeDeleted As Int64 = 0
  Private mFilesNotDeleted As Int64 = 0
  Private mFileSizeNotDeleted As Int64 = 0
  Private mFilesSkipped As Int64 = 0
  Private mFileSizeSkipped As Int64 = 0

  Sub New(ByVal pAppl As Application, pDI As IDisplayInformation)
    mAppl = pAppl
    mDI = pDI
  End Sub

  Public Property TestMode() As Boolean
    Get
      Return mTestMode
    End Get
    Set(value As Boolean)
      mTestMode = value
    End Set
  End Property

  Public Property Log() As Boolean
    Get
      Return mLog
    End Get
    Set(value As Boolean)
      mLog = value
    End Set
  End Property

  ''' <summary>
  ''' Stays False until Execute has run ParseArguments.
  ''' </summary>
  Public ReadOnly Property NoUpdateCheck() As Boolean
    Get
      Return mNoUpdateCheck
    End Get
  End Property

  Private Sub AddText(ByVal pText As String)
    mDI.AddText(pText)
  End Sub

  Private Sub AddText(pText As String, pColor As System.Drawing.Color)
    mDI.AddText(pText, pColor)
  End Sub

  Private Sub UpdateStatusBar(ByVal pText As String)
    mDI.UpdateStatusBar(pText)
  End Sub

  ''' <summary>
  ''' Steps in order: set defaults, resolve the Windows directory, parse, validate, run each action
  ''' in argument order, then report totals to the display and the event log.
  ''' </summary>
  Friend Sub Execute()
    Try
      ' These defaults are set before ParseArguments so that DAYS and FILESTOKEEP can override
      ' them. With no DAYS argument, files newer than one day are passed as 1 to the EraseTree.
      mDaysToKeep = 1
      mFilesToKeep = 0

      Dim lText As String
      Dim lWinDir As String
      Try
        ' The Windows directory is needed for both TEMP and DUMP. If it cannot be found, the run
        ' ends before any argument is even parsed.
        lWinDir = StringUtilities.CheckPathEnding(mFU.GetWindowsDir())
      Catch ex As Exception
        AddText("Unable to retrieve a valid path to the directory Windows is installed in!", Drawing.Color.Red)
        Exit Sub
      End Try

      ' Parsing must come before validation because ParseArguments may add TEMP and DUMP to the
      ' holder when no action was given.
      ParseArguments()
      ' AreAllArgumentsValid returns True only when every argument is recognised.
      If Not AreAllArgumentsValid() Then Exit Sub

      ' Only the action arguments do work in this loop. Options were already applied, so "/Path:x
      ' /Days:5" still uses 5 days for x.
      For Each lArgument As Argument In mAppl.AH
        With lArgument
          Select Case .ArgumentName
            Case cParameterPath
              Dim lValue As String = .ArgumentValue
              ' A blank path exits the whole Sub. Later actions are skipped and no summary is
              ' written.
              If Trim(lValue) = "" Then
                'technically the path is specified after the equals sign, but this well help for consumers
                AddText("Valid path not specified after /Path:", Drawing.Color.Red)
                Exit Sub
              Else
                EmptyFolder(lValue, mFileMask, mFileKeepMask, mDaysToKeep, mFilesToKeep, mIgnoreLastAccessed)
              End If

            Case cParameterTemp
              ' Two folders are cleaned: the user temp folder and Windows\TEMP. EmptyTempFolder
              ' checks that each one really ends in a temp-like name.
              EmptyTempFolder(FileUtilities.GetTempDir, mFileMask, mFileKeepMask, mDaysToKeep, mFilesToKeep, mIgnoreLastAccessed)
              EmptyTempFolder(lWinDir & "TEMP\", mFileMask, mFileKeepMask, mDaysToKeep, mFilesToKeep, mIgnoreLastAccessed)

            Case cParameterDump
              Try
                ' Reads the Common Documents folder from the registry, with "" as the default, and
                ' appends DrWatson. If the value is missing, the result is only "DrWatson" or
                ' "\DrWatson" (8 or 9 characters), so the length test below skips it.
                Dim lDw As String = StringUtilities.CheckPathEnding(RegUtilities.GetKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders", "Common Documents", "")) & "DrWatson"
                If Len(lDw) > 10 Then
                  ' Days and files-to-keep are forced to 0 here, so DAYS and FILESTOKEEP have no
                  ' effect on the DrWatson folder.
                  EmptyFolder(lDw, mFileMask, mFileKeepMask, 0, 0, mIgnoreLastAccessed)
                End If
              Catch ex As Exception
                AddText(String.Format("Unable to locate and remove DrWatson files. ({0})", ex.Message), Drawing.Color.Red)
              End Try

              'alleen eraseMemoryDump is in Vista en XP aan de orde
              '(onder XP bestaan de files anders wel (verborgen) maar kunnen worden verwijderd)
              RemoveOldFile(lWinDir & "MEMORY.DMP", 0, mIgnoreLastAccessed)
              ' The dump files sit outside the DrWatson Try, so they are still removed even if the
              ' registry lookup failed.
              RemoveOldFile(lWinDir & "USER.DMP", 0, mIgnoreLastAccessed)

            Case cParameterSubfolders
              Dim lValue As String = .ArgumentValue
              If Trim(lValue) = "" Then
                'technically the path is specified after the equals sign, but this well help for consumers
                AddText("Valid path not specified after /Subfolders:", Drawing.Color.Red)
                Exit Sub
              Else
                RemoveEmptySubFolders(lValue)
              End If
          End Select
        End With
      Next
      ' Reached only if no action exited early. The same text goes to the display and to the
      ' Windows event log.
      lText = CreateInformationAboutDeletedItems()
      AddText(lText)
      AddText(" ")
      LogError.WriteToEventLog("EraseTemp ended" & vbCrLf & lText, EventLogEntryType.Information)
    Catch ex As Exception
      ' Any exception that escapes an action ends all remaining actions and also skips the
      ' summary.
      LogError.ReportError(Me.GetType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
      AddText(String.Format("{0}.{1}: {2}", Me.GetType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message), Drawing.Color.Red)
    End Try
  End Sub

  Private Sub ParseArguments()
    ' When none of the four action arguments is present, TEMP and DUMP are added to the holder, so
    ' the loop in Execute runs both by default.
    If Not mAppl.AH.Contains(cParameterPath) And Not mAppl.AH.Contains(cParameterTemp) And _
       Not mAppl.AH.Contains(cParameterSubfolders) And Not mAppl.AH.Contains(cParameterDump) Then
      mAppl.AH.Add(cParameterTemp, String.Empty)
      mAppl.AH.Add(cParameterDump, String.Empty)
    End If

    If mAppl.AH.Contains(cParameterTest) Then
      mTestMode = True
    End If
    If mAppl.AH.Contains(cParameterKeepfolders) Then
      mKeepFolders = True
    End If
    If mAppl.AH.Contains(cParameterNosub) Then
      mRecurseDirectories = False
    End If
    If mAppl.AH.Contains(cParameterKeepreadonly) Then
      mKeepReadOnly = True
    End If
    If mAppl.AH.Contains(cParameterHideskipped) Then
      mHideSkipped = True
    End If
    If mAppl.AH.Contains(cParameterNoupdatecheck) Then
      mNoUpdateCheck = True
    End If

    If mAppl.AH.Contains(cParameterDays) Then
      Dim lArgument As Argument = mAppl.AH.GetArgument(cParameterDays)
      ' Val reads leading digits only, so "7days" gives 7 and "abc" gives 0. CInt then rounds, so
      ' "2.5" gives 2 under banker's rounding. A value too large for Integer throws, and Execute's
      ' handler reports it.
      mDaysToKeep = CInt(Val(lArgument.ArgumentValue))
    End If
    If mAppl.AH.Contains(cParameterFilestokeep) Then
      Dim lArgument As Argument = mAppl.AH.GetArgument(cParameterFilestokeep)
      mFilesToKeep = CInt(Val(lArgument.ArgumentValue))
    End If
    If mAppl.AH.Contains(cParameterIgnorelastaccessed) Then
      mIgnoreLastAccessed = True
    End If
    If mAppl.AH.Contains(cParameterLog) Then
      Dim lArgument As Argument = mAppl.AH.GetArgument(cParameterLog)
      Dim lLogName As String = Trim(lArgument.ArgumentValue)
      ' A blank log name only disables logging. The run itself continues.
      If lLogName = "" Then
        'technically the path is specified after the equals sign, but this well help for consumers
        AddText("Please specify a log file!", Drawing.Color.Red)
        AddText(" ")
        Me.Log = False
      Else
        Me.Log = True
        Dim lAppendDate As Boolean = False
        If mAppl.AH.Contains(cParameterLogdate) Then
          lAppendDate = True
        Else
          lAppendDate = False
        End If
        ' LOGDATE only matters when LOG has a name. It controls the second constructor argument.
        mLogger = New Logger(lLogName, lAppendDate, True, False)
      End If
    End If
    If mAppl.AH.Contains(cParameterRegex) Then
      Dim lArgument As Argument = mAppl.AH.GetArgument(cParameterRegex)
      'throw the kitchen sink at this:
      Dim lMask As String = String.Empty
      ' A blank mask leaves the field as String.Empty. The mask is passed on to EraseTree without
      ' any checking here.
      lMask = lArgument.ArgumentValue.Trim
      If String.IsNullOrEmpty(lMask) = False Then
        mFileMask = lMask
      End If
    End If
    If mAppl.AH.Contains(cParameterKeepregex) Then
      Dim lArgument As Argument = mAppl.AH.GetArgument(cParameterKeepregex)
      'throw the kitchen sink at this:
      Dim lMask As String = String.Empty
      lMask = lArgument.ArgumentValue.Trim
      If String.IsNullOrEmpty(lMask) = False Then
        mFileKeepMask = lMask
      End If
    End If

  End Sub

  ''' <summary>
  ''' Whitelist check. It stops at the first unknown argument, reports it, and returns False, so
  ''' only one bad name is shown per run.
  ''' </summary>
  Private Function AreAllArgumentsValid() As Boolean
    For Each lArgument As Argument In mAppl.AH
      Select Case lArgument.ArgumentName
        Case cParameterPath, _
        cParameterTemp, _
        cParameterDump, _
        cParameterSubfolders, _
        cParameterNosub, _
        cParameterKeepfolders, _
        cParameterKeepreadonly, _
        cParameterDays, _
        cParameterIgnorelastaccessed, _
        cParameterTest, _
        cParameterSilent, _
        cParameterMinimized, _
        cParameterLog, _
        cParameterLogdate, _
        cParameterNoclose, _
        cParameterHideskipped, _
        cParameterFilestokeep, _
        cParameterQuestion, _
        cParameterHelp, _
        cParameterRegex, _
        cParameterKeepregex, _
        cParameterNoupdatecheck, _
        cParameterNodisclaimer

        Case Else
          AddText(String.Format("{0} is not a valid argument!", lArgument.ArgumentName), Drawing.Color.Red)
          Return False
      End Select
    Next
    Return True
  End Function

  ''' <summary>
  ''' Builds one line using singular or plural wording. For example, 0 folders and one file of 2048
  ''' bytes gives "0 folders deleted, 1 file deleted (2 kb)". The skipped and error parts are added
  ''' only when their counts are above zero.
  ''' </summary>
  Private Function CreateInformationAboutDeletedItems() As String
    Dim lText As New Text.StringBuilder

    If mFoldersDeleted = 1 Then
      lText.Append(mFoldersDeleted & " folder deleted, ")
    Else
      lText.Append(mFoldersDeleted & " folders deleted, ")
    End If
    If mFilesDeleted = 1 Then
      lText.Append(mFilesDeleted & " file deleted (")
    Else
      lText.Append(mFilesDeleted & " files deleted (")
    End If
    lText.Append(SizeAsText(mFileSizeDeleted) & ")")
    If mFilesSkipped > 0 Then
      lText.Append(", ")
      If mFilesSkipped = 1 Then
        lText.Append(mFilesSkipped & " file skipped (")
      Else
        lText.Append(mFilesSkipped & " files skipped (")
      End If
      lText.Append(SizeAsText(mFileSizeSkipped) & ")")
    End If
    If mFilesNotDeleted > 0 Then
      lText.Append(", ")
      If mFilesNotDeleted = 1 Then
        lText.Append(mFilesNotDeleted & " error while trying to delete (")
      Else
        lText.Append(mFilesNotDeleted & " errors while trying to delete (")
      End If
      lText.Append(SizeAsText(mFileSizeNotDeleted) & ")")
    End If

    Return lText.ToString
  End Function

  ''' <summary>
  ''' Uses integer division, so values are truncated rather than rounded. 1536 gives "1 kb", 1048575
  ''' gives "1023 kb", and 5000000 gives "4 Mb".
  ''' </summary>
  Private Function SizeAsText(ByVal pSize As Int64) As String
    Try
      If pSize < 1024 Then
        Return pSize & " bytes"
      End If
      If pSize < 1024 * 1024 Then
        Return pSize \ 1024 & " kb"
      End If
      Return pSize \ (1024 * 1024) & " Mb"
    Catch ex As Exception
      Return ""
    End Try
  End Function

  Private Sub EmptyFolder(ByVal pPath As String, ByVal pFileMask As String, ByVal pFileKeepMask As String, pDaysToKeep As Integer, pFilesToKeep As Integer, ByVal pIgnoreLastAccessed As Boolean)
    Try
      ' Blank paths are rejected. Other paths go on to the protected-folder check.
      If Trim(pPath) = "" Then
        AddText(String.Format("Unsupported Dir: '{0}'", pPath), Drawing.Color.Red)
        Exit Sub
      End If

      ' The path is normalised with the same helper that is applied to the Windows and system
      ' directories below, so both sides of the comparison are built the same way.
      pPath = StringUtilities.CheckPathEnding(pPath)

      Dim sPath As String = UCase(pPath)
      ' UCase makes the comparison case-insensitive. Only these three exact folders are refused:
      ' C:\, the Windows directory and the system directory.
      If sPath = "C:\" Or sPath = UCase(StringUtilities.CheckPathEnding(mFU.GetWindowsDir)) Or sPath = UCase(StringUtilities.CheckPathEnding(FileUtilities.GetWindowsSystemDir)) Then
        AddText(String.Format("Illegal Dir: '{0}'. That looks like a dangerous folder!", pPath), Drawing.Color.Red)
        Exit Sub
      End If

      ' Assigning the new tree to the WithEvents field connects the handlers before EmptyFolder
      ' runs, so its events reach the counters and the display.
      mET = New EraseTree(pPath, mTestMode, mHideSkipped)
      mET.EmptyFolder(pFileMask, pFileKeepMask, pDaysToKeep, pFilesToKeep, pIgnoreLastAccessed, mKeepFolders, mRecurseDirectories, mKeepReadOnly)

    Catch ex As Exception
      ' The inner Try keeps a failure while reporting from escaping into Execute, so the next
      ' action still runs.
      Try
        LogError.ReportError(Me.GetType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
        AddText(String.Format("{0}.{1}: {2}", Me.GetType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message), Drawing.Color.Red)
      Catch
      End Try
    End Try
  End Sub

  ''' <summary>
  ''' Only a blank path is rejected here. The protected-folder check in EmptyFolder is not applied
  ''' to SUBFOLDERS.
  ''' </summary>
  Private Sub RemoveEmptySubFolders(ByVal pPath As String)
    Try
      If Trim(pPath) = "" Then
        AddText(String.Format("Unsupported Dir: '{0}'", pPath), Drawing.Color.Red)
        Exit Sub
      End If

      pPath = StringUtilities.CheckPathEnding(pPath)

      mET = New EraseTree(pPath, mTestMode, mHideSkipped)
      mET.RemoveEmptySubFolders(mKeepReadOnly)

    Catch ex As Exception
      Try
        LogError.ReportError(Me.GetType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
        AddText(String.Format("{0}.{1}: {2}", Me.GetType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message), Drawing.Color.Red)
      Catch
      End Try
    End Try
  End Sub

  ''' <summary>
  ''' pPath names a single file, so no path-ending normalisation is done. pDaysToKeep is 0 for every
  ''' call made from Execute.
  ''' </summary>
  Private Sub RemoveOldFile(ByVal pPath As String, pDaysToKeep As Integer, ByVal pIgnoreLastAccessed As Boolean)
    Try
      If Trim(pPath) = "" Then
        AddText(String.Format("Unsupported Dir: '{0}'", pPath), Drawing.Color.Red)
        Exit Sub
      End If

      mET = New EraseTree(pPath, mTestMode, mHideSkipped)
      mET.RemoveOldFile(pDaysToKeep, pIgnoreLastAccessed, mKeepReadOnly)

    Catch ex As Exception
      Try
        LogError.ReportError(Me.GetType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
        AddText(String.Format("{0}.{1}: {2}", Me.GetType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message), Drawing.Color.Red)
      Catch
      End Try
    End Try
  End Sub

  Private Sub EmptyTempFolder(ByVal pPath As String, ByVal pFileMask As String, ByVal pFileKeepMask As String, pDaysToKeep As Integer, pFilesToKeep As Integer, ByVal pIgnoreLastAccessed As Boolean)
    Try
      If Trim(pPath) = "" Then
        AddText(String.Format("Unsupported Dir: '{0}'", pPath), Drawing.Color.Red)
        Exit Sub
      End If

      ' Takes the last path segment after trimming trailing backslashes. For example,
      ' "C:\Users\x\AppData\Local\Temp\" gives "TEMP".
      Dim sPath As String = UCase(StringUtilities.ExtractFilename(StringUtilities.RTrimText(pPath, "\")))
      ' Besides TEMP and TMP, the single names 1 to 5 are also accepted, even though the message
      ' only mentions TEMP and TMP.
      If sPath <> cParameterTemp AndAlso sPath <> "TMP" AndAlso sPath <> "1" AndAlso sPath <> "2" AndAlso sPath <> "3" AndAlso sPath <> "4" AndAlso sPath <> "5" Then
        AddText(String.Format("Unsupported TEMP Dir: '{0}'. It must end with TEMP or TMP!", pPath), Drawing.Color.Red)
        Exit Sub
      End If

      ' A folder that passes this check still goes through EmptyFolder's protected-folder check.
      EmptyFolder(pPath, pFileMask, pFileKeepMask, pDaysToKeep, pFilesToKeep, pIgnoreLastAccessed)
    Catch ex As Exception
      LogError.ReportError(Me.GetType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
      AddText(String.Format("{0}.{1}: {2}", Me.GetType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message), Drawing.Color.Red)
    End Try
  End Sub


  ''' <summary>
  ''' Relays EraseTree progress text, with its colour, to the display unchanged.
  ''' </summary>
  Private Sub m_ET_FileTreeChange(ByVal pText As String, ByVal pColor As Drawing.Color) Handles mET.FileTreeChange
    Try
      AddText(pText, pColor)
    Catch ex As Exception
      LogError.ReportError(Me.GetType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
      AddText(String.Format("{0}.{1}: {2}", Me.GetType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message), Drawing.Color.Red)
    End Try
  End Sub

  ''' <summary>
  ''' Relays status-bar text from the current EraseTree.
  ''' </summary>
  Private Sub m_ET_UpdateStatusBar(ByVal pText As String) Handles mET.UpdateStatusBar
    Try
      UpdateStatusBar(pText)
    Catch ex As Exception
      LogError.ReportError(Me.GetType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
      AddText(String.Format("{0}.{1}: {2}", Me.GetType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message), Drawing.Color.Red)
    End Try
  End Sub

  ''' <summary>
  ''' Counting and logging are in separate Trys, so a logging failure cannot undo the count, and a
  ''' counting failure does not stop the log entry.
  ''' </summary>
  Private Sub m_ET_FileDeleted(ByVal pFile As String, ByVal pSize As Long) Handles mET.FileDeleted
    Try
      mFilesDeleted += 1
      mFileSizeDeleted += pSize
    Catch
    End Try
    Try
      ' Writes an entry only when LOG gave a name. A blank LOG leaves mLog False, and if LOG was
      ' never given, mLogger is Nothing.
      If mLog AndAlso mLogger IsNot Nothing Then mLogger.AddEntry(pFile)
    Catch
    End Try
  End Sub

  ''' <summary>
  ''' Files that failed to delete are counted here. The summary reports them as errors.
  ''' </summary>
  Private Sub m_ET_FileNotDeleted(ByVal pFile As String, ByVal pSize As Long) Handles mET.FileNotDeleted
    Try
      mFilesNotDeleted += 1
      mFileSizeNotDeleted += pSize
    Catch
    End Try
  End Sub

  ''' <summary>
  ''' Skipped files are counted here. The summary mentions them only when there is at least one.
  ''' </summary>
  Private Sub m_ET_FileSkipped(ByVal pFile As String, ByVal pSize As Long) Handles mET.FileSkipped
    Try
      mFilesSkipped += 1
      mFileSizeSkipped += pSize
    Catch
    End Try
  End Sub

  ''' <summary>
  ''' Each folder removal raised by the current EraseTree adds one to the folder total.
  ''' </summary>
  Private Sub m_ET_FolderDeleted(ByVal pFolder As String) Handles mET.FolderDeleted
    Try
      mFoldersDeleted += 1
    Catch
    End Try
  End Sub

#Region "IDisposable Support"
  ''' <summary>
  ''' Makes a second Dispose call do nothing.
  ''' </summary>
  Private mDisposedValue As Boolean = False ' To detect redundant calls

  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Protected Overridable Sub Dispose(pDisposing As Boolean)
    ' Log is turned off first, so any FileDeleted event arriving after this point skips the
    ' logger.
    If Not Me.mDisposedValue Then
      Me.Log = False
      If pDisposing Then
        If mLogger IsNot Nothing Then
          mLogger.Dispose()
        End If
      End If
      ' The reference is dropped in both branches, but only the pDisposing path calls Dispose on
      ' the logger.
      mLogger = Nothing
    End If

    Me.mDisposedValue = True
  End Sub

  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code. Put cleanup code in Dispose(bDisposing As Boolean) above.
    Dispose(True)
    ' Called after Dispose(True), so no finalizer pass is requested for this object.
    GC.SuppressFinalize(Me)
  End Sub
#End Region

End Class

End Namespace
