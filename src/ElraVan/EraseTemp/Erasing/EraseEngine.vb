' Runs a command-line driven cleanup: Execute reads switches from the application's argument
' collection, checks them, then walks the arguments in order and sends each PATH, TEMP, DUMP and
' SUBFOLDERS entry to a helper that builds a fresh EraseTree and calls into it. The EraseTree
' raises events that this class handles. The handlers count deleted, skipped and failed files and
' deleted folders, forward progress text to the IDisplayInformation sink and add deleted file
' names to an optional log. ParseArguments must run before AreAllArgumentsValid and before the
' dispatch loop, because it fills the option fields the helpers read and may add default targets.
' The totals are summarized once at the end on the display and in the Windows event log, and
' failures are signalled through Environment.ExitCode.
Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports ElraVan.Common
Imports ElraVan.EraseTemp.DisplayInformation
Imports ElraVan.EraseTemp.FormsApp
Imports ElraVan.EraseTemp.Logging
Namespace ElraVan.EraseTemp.Erasing
     ''' <summary>
     ''' Holds a Logger when /LOG is given, so whoever creates this object should dispose it after
     ''' Execute to dispose that Logger too.
     ''' </summary>
     Friend Class EraseEngine
          Implements IDisposable

          ''' <summary>
          ''' Switch names are matched against ArgumentName in Select Case statements. A new switch
          ''' must also be added to the list in AreAllArgumentsValid, or it is rejected as
          ''' invalid.
          ''' </summary>
          Public Const CParameterTest As String = "TEST"
          ''' <summary>
          ''' Its value is a '|'-separated list of folders to empty, for example /PATH:C:\A|C:\B,
          ''' and each entry is handled separately.
          ''' </summary>
          Public Const CParameterPath As String = "PATH"

          ''' <summary>
          ''' Also used as a literal folder name: Execute combines it with the Windows directory and
          ''' EmptyTempFolder accepts it as a final folder name, so changing the value changes those
          ''' paths too.
          ''' </summary>
          Public Const CParameterTemp As String = "TEMP"
          ''' <summary>
          ''' Removes MEMORY.DMP and USER.DMP from the Windows directory, ignoring /DAYS.
          ''' </summary>
          Public Const CParameterDump As String = "DUMP"
          ''' <summary>
          ''' Its value is a '|'-separated list of folders whose empty subfolders are removed.
          ''' </summary>
          Public Const CParameterSubfolders As String = "SUBFOLDERS"
          Public Const CParameterKeepfolders As String = "KEEPFOLDERS"
          Public Const CParameterNosub As String = "NOSUB"
          Public Const CParameterKeepreadonly As String = "KEEPREADONLY"
          Public Const CParameterHideskipped As String = "HIDESKIPPED"
          Public Const CParameterHideDetails As String = "HIDEDETAILS"
          ''' <summary>
          ''' Parsed as a whole Int32 into mDaysToKeep, which defaults to 1 when the switch is
          ''' absent.
          ''' </summary>
          Public Const CParameterDays As String = "DAYS"
          ''' <summary>
          ''' Parsed as a whole Int32 into mFilesToKeep, which defaults to 0 when the switch is
          ''' absent.
          ''' </summary>
          Public Const CParameterFilestokeep As String = "FILESTOKEEP"
          Public Const CParameterIgnorelastaccessed As String = "IGNORELASTACCESSED"
          Public Const CParameterRegex As String = "REGEX"
          Public Const CParameterKeepregex As String = "KEEPREGEX"
          ''' <summary>
          ''' Requires a non-blank file name, and LOGDATE is only read when LOG is present.
          ''' </summary>
          Public Const CParameterLog As String = "LOG"
          Public Const CParameterLogdate As String = "LOGDATE"
          ''' <summary>
          ''' SILENT, MINIMIZED, NOCLOSE, NODISCLAIMER and DELAYCLOSE are accepted by
          ''' AreAllArgumentsValid but never read in this class.
          ''' </summary>
          Public Const CParameterSilent As String = "SILENT"
          Public Const CParameterMinimized As String = "MINIMIZED"
          Public Const CParameterNoclose As String = "NOCLOSE"
          Public Const CParameterNoupdatecheck As String = "NOUPDATECHECK"
          Public Const CParameterNodisclaimer As String = "NODISCLAIMER"
          Public Const CParameterQuestion As String = "?"
          Public Const CParameterHelp As String = "HELP"
          Public Const CParameterDelayClose As String = "DELAYCLOSE"

          ''' <summary>
          ''' Assigned to Environment.ExitCode at the point of failure; a later failure overwrites
          ''' an earlier code, so the final exit code reflects the last failure recorded.
          ''' </summary>
          Public Const CErrorStartUp As Integer = 1
          Public Const CErrorArgument As Integer = 2
          Public Const CErrorExecution As Integer = 3

          ''' <summary>
          ''' Supplies the parsed arguments through its AH collection, which ParseArguments may also
          ''' add TEMP and DUMP to.
          ''' </summary>
          Private ReadOnly mAppl As FormsApp.Application
          ''' <summary>
          ''' Receives all messages and status-bar text produced here and forwarded from EraseTree.
          ''' </summary>
          Private ReadOnly mDI As IDisplayInformation
          ''' <summary>
          ''' Replaced by a new EraseTree for every folder or file processed; being WithEvents, the
          ''' handlers below follow whichever instance is currently assigned, so totals from all
          ''' targets accumulate in the counter fields.
          ''' </summary>
          Private WithEvents mET As EraseTree
          Private ReadOnly mFU As FileUtilities = New FileUtilities
          ''' <summary>
          ''' Created only by ParseArguments when /LOG has a file name, and disposed in Dispose.
          ''' </summary>
          Private mLogger As Logger

          ''' <summary>
          ''' Option flags set from switches in ParseArguments; each switch can only move its flag
          ''' away from the default shown, never back.
          ''' </summary>
          Private mTestMode As Boolean = False
          Private mDisplayInformationAboutEachFile As Boolean = True
          Private mLog As Boolean = False
          Private mKeepFolders As Boolean = False
          Private mRecurseDirectories As Boolean = True
          Private mKeepReadOnly As Boolean = False
          Private mHideSkipped As Boolean = False
          Private mIgnoreLastAccessed As Boolean = False
          Private mNoUpdateCheck As Boolean = False
          ''' <summary>
          ''' Both are overwritten in Execute before parsing, so the values here are not the
          ''' effective defaults.
          ''' </summary>
          Private mFilesToKeep As Integer
          Private mDaysToKeep As Integer
          ''' <summary>
          ''' Stay empty unless /REGEX or /KEEPREGEX supply a non-blank pattern, and are passed
          ''' unchanged to EraseTree.EmptyFolder.
          ''' </summary>
          Private mFileMask As String = String.Empty
          Private mFileKeepMask As String = String.Empty

          ''' <summary>
          ''' Running totals updated only by the EraseTree event handlers and never reset, so they
          ''' cover every target processed; CreateInformationAboutDeletedItems reads them for the
          ''' summary.
          ''' </summary>
          Private mFoldersDeleted As Long = 0
          Private mFilesDeleted As Long = 0
          Private mFileSizeDeleted As Long = 0

          ''' <summary>
          ''' Files EraseTree reported as failed to delete, counted separately from skipped files.
          ''' </summary>
          Private mFilesNotDeleted As Long = 0
          Private mFileSizeNotDeleted As Long = 0

          ''' <summary>
          ''' Files EraseTree reported as skipped, shown in the summary only when nonzero.
          ''' </summary>
          Private mFilesSkipped As Long = 0
          Private mFileSizeSkipped As Long = 0


          ''' <summary>
          ''' Only stores the collaborators; no argument parsing or file access happens until
          ''' Execute.
          ''' </summary>
          Public Sub New(pAppl As FormsApp.Application, pDI As IDisplayInformation)
               MyBase.New()
               mAppl = pAppl
               mDI = pDI
          End Sub

          ''' <summary>
          ''' Read each time a helper constructs an EraseTree; /TEST can switch it on during parsing
          ''' but no switch turns it off.
          ''' </summary>
          Public Property TestMode() As Boolean
               Get
                    Return mTestMode
               End Get
               Set(value As Boolean)
                    mTestMode = value
               End Set
          End Property

          ''' <summary>
          ''' Gates only the FileTreeChange and UpdateStatusBar handlers; /HIDEDETAILS sets it False
          ''' during parsing, overriding a True set earlier through this property, while counting
          ''' continues.
          ''' </summary>
          Public Property DisplayInformationAboutEachFile() As Boolean
               Get
                    Return mDisplayInformationAboutEachFile
               End Get
               Set(value As Boolean)
                    mDisplayInformationAboutEachFile = value
               End Set
          End Property

          ''' <summary>
          ''' Set True by ParseArguments only once a Logger has been created; Dispose sets it False
          ''' so the FileDeleted handler stops writing entries.
          ''' </summary>
          Public Property Log() As Boolean
               Get
                    Return mLog
               End Get
               Set(value As Boolean)
                    mLog = value
               End Set
          End Property

          ''' <summary>
          ''' Only ParseArguments sets the backing field, so this reflects /NOUPDATECHECK only after
          ''' Execute has parsed the arguments.
          ''' </summary>
          Public ReadOnly Property NoUpdateCheck() As Boolean
               Get
                    Return mNoUpdateCheck
               End Get
          End Property

          ''' <summary>
          ''' These wrappers route every message through the IDisplayInformation sink passed to the
          ''' constructor.
          ''' </summary>
          Private Overloads Sub AddText(pText As String, pColor As Color)
               mDI.AddText(pText, pColor)
          End Sub

          Private Overloads Sub AddText(pText As String)
               mDI.AddText(pText)
          End Sub

          Private Sub UpdateStatusBar(pText As String)
               mDI.UpdateStatusBar(pText)
          End Sub

          Friend Sub Execute()
               Try
                    'Initialize local variables
                    mDaysToKeep = 1
                    ' Both option values are reset on each call, so without /DAYS the EraseTree
                    ' receives 1 day and without /FILESTOKEEP it receives 0 files.
                    mFilesToKeep = 0

                    Dim lWindowsDir As String
                    Try
                         ' The Windows directory is needed by the TEMP and DUMP cases, so it is
                         ' resolved before parsing; if this throws, exit code 1 is set and no
                         ' argument is processed.
                         lWindowsDir = StringUtilities.CheckPathEnding(mFU.GetWindowsDir())
                    Catch ex As Exception
                         Environment.ExitCode = CErrorStartUp
                         AddText("Unable to retrieve a valid path to the directory Windows is installed in!", Color.Red)
                         Return
                    End Try

                    'Parse arguments
                    If ParseArguments() = False Then
                         ' ParseArguments has already set the exit code and shown the reason.
                         Return
                    End If

                    'Check if any invalid arguments are specified
                    If AreAllArgumentsValid() = False Then
                         ' Validation runs after parsing, so a default TEMP/DUMP pair or a Logger
                         ' may already exist when an unknown switch stops the run here.
                         Return
                    End If

                    'Loop through the arguments and erase files.
                    For Each lArg As Common.Argument In mAppl.AH
                         ' Arguments are handled in their order in AH, so /DUMP before /PATH
                         ' deletes the dump files first; option switches that are not targets fall
                         ' through the Select Case untouched.
                         Dim lArgumentName As String
                         Dim lArgumentValue As String

                         With lArg
                              lArgumentName = .ArgumentName
                              lArgumentValue = .ArgumentValue
                         End With

                         Select Case lArgumentName
                              Case CParameterPath
                                   ' A blank value ends the whole run with exit code 2, skipping
                                   ' later targets and the summary.
                                   If String.IsNullOrWhiteSpace(lArgumentValue) Then
                                        Environment.ExitCode = CErrorArgument
                                        AddText($"Valid path not specified after /Path:", Color.Red)
                                        Return
                                   End If

                                   'Loop through all folders like TEMP, changes, temp, bahtemp etc.
                                   Dim lFolders As String() = lArgumentValue.Split("|"c)
                                   ' Every listed folder is tried even after one fails, and only
                                   ' afterward does a failure stop the run. For example
                                   ' 'C:\A||C:\B' splits into three entries: the empty middle one
                                   ' is skipped and both folders are processed before lError is
                                   ' checked.
                                   Dim lError As Boolean = False
                                   For Each lFolder As String In lFolders
                                        If String.IsNullOrWhiteSpace(lFolder) Then
                                             Continue For
                                        End If
                                        If EmptyFolder(lFolder, mFileMask, mFileKeepMask, mDaysToKeep, mFilesToKeep, mIgnoreLastAccessed) = False Then
                                             lError = True
                                        End If
                                   Next
                                   If lError Then
                                        'Error situation
                                        Return
                                   End If
                              ' The user TEMP folder is emptied first; if it fails, the Windows
                              ' TEMP folder is not attempted and the run stops.
                              Case CParameterTemp
                                   ' User TEMP folder
                                   If EmptyTempFolder(FileUtilities.GetTempDir(), mFileMask, mFileKeepMask, mDaysToKeep, mFilesToKeep, mIgnoreLastAccessed) = False Then
                                        ' Error situation
                                        Return
                                   End If
                                   ' TEMP folder in the Windows directory
                                   If EmptyTempFolder(Path.Combine(lWindowsDir, CParameterTemp), mFileMask, mFileKeepMask, mDaysToKeep, mFilesToKeep, mIgnoreLastAccessed) = False Then
                                        ' Error situation
                                        Return
                                   End If
                              ' Dump files are removed with 0 days to keep whatever /DAYS says,
                              ' and RemoveOldFile returns nothing, so the loop continues even if a
                              ' deletion fails.
                              Case CParameterDump
                                   RemoveOldFile(Path.Combine(lWindowsDir, "MEMORY.DMP"), 0, mIgnoreLastAccessed)
                                   RemoveOldFile(Path.Combine(lWindowsDir, "USER.DMP"), 0, mIgnoreLastAccessed)
                              Case CParameterSubfolders
                                   If String.IsNullOrWhiteSpace(lArgumentValue) Then
                                        Environment.ExitCode = CErrorArgument
                                        AddText($"Valid path not specified after /Subfolders:", Color.Red)
                                        Return
                                   End If

                                   'Loop through all subfolders like TEMP, changes, temp, bahtemp etc.
                                   Dim lFolders As String() = lArgumentValue.Split("|"c)
                                   ' Same pattern as the PATH case: each listed folder is tried,
                                   ' and any single failure stops the run after the loop.
                                   Dim lError As Boolean = False
                                   For Each lSubFolders As String In lFolders
                                        If String.IsNullOrWhiteSpace(lSubFolders) Then
                                             Continue For
                                        End If
                                        If RemoveEmptySubFolders(lSubFolders) = False Then
                                             lError = True
                                        End If
                                   Next
                                   If lError Then
                                        'Error situation
                                        Return
                                   End If
                         End Select
                    Next

                    ' Reached only when no PATH, TEMP or SUBFOLDERS target failed; the same text
                    ' goes to the display and, after a header line, to the event log.
                    Dim lDeletedInfo As String = CreateInformationAboutDeletedItems()

                    AddText(lDeletedInfo)
                    AddText(" ")
                    LogError.WriteToEventLog($"EraseTemp session information{vbCrLf}{lDeletedInfo}", EventLogEntryType.Information)
               Catch ex As Exception
                    ' An unexpected exception anywhere in the loop stops processing with exit code
                    ' 3, and the totals gathered so far are not summarized.
                    Environment.ExitCode = CErrorExecution
                    LogError.ReportError(Me.GetType().FullName, MethodBase.GetCurrentMethod().Name, ex.Message, "", False)
                    AddText($"{Me.GetType().FullName}.{MethodBase.GetCurrentMethod().Name}: {ex.Message}", Color.Red)
               Finally
                    LogError.WriteToEventLog("EraseTemp ended", EventLogEntryType.Information)
               End Try
          End Sub

          ''' <summary>
          ''' Fills the option fields from AH and returns False, with exit code 2 and a red message,
          ''' at the first malformed value; switches without values are only tested for presence.
          ''' </summary>
          Private Function ParseArguments() As Boolean
               ' With no target switch at all, TEMP and DUMP are added to AH, so a bare invocation
               ' cleans both TEMP folders and the dump files.
               If mAppl.AH.Contains(CParameterPath) = False AndAlso mAppl.AH.Contains(CParameterTemp) = False AndAlso mAppl.AH.Contains(CParameterSubfolders) = False AndAlso mAppl.AH.Contains(CParameterDump) = False Then
                    mAppl.AH.Add(CParameterTemp, String.Empty)
                    mAppl.AH.Add(CParameterDump, String.Empty)
               End If
               If (mAppl.AH.Contains(CParameterTest)) Then
                    mTestMode = True
               End If
               If mAppl.AH.Contains(CParameterKeepfolders) Then
                    mKeepFolders = True
               End If
               If mAppl.AH.Contains(CParameterNosub) Then
                    mRecurseDirectories = False
               End If
               If mAppl.AH.Contains(CParameterKeepreadonly) Then
                    mKeepReadOnly = True
               End If
               If mAppl.AH.Contains(CParameterHideskipped) Then
                    mHideSkipped = True
               End If
               If mAppl.AH.Contains(CParameterHideDetails) Then
                    mDisplayInformationAboutEachFile = False
               End If
               If mAppl.AH.Contains(CParameterNoupdatecheck) Then
                    mNoUpdateCheck = True
               End If

               'Check for /DAYS
               Dim lArgument As Common.Argument

               ' TryParse writes 0 into mDaysToKeep when it fails, but the method then returns
               ' False, so that value is never used. A value such as 'abc' or '7.5' is rejected,
               ' while negative whole numbers parse and are passed on unchanged.
               If mAppl.AH.Contains(CParameterDays) Then
                    lArgument = mAppl.AH.GetArgument(CParameterDays)
                    If Int32.TryParse(lArgument.ArgumentValue, mDaysToKeep) = False Then
                         Environment.ExitCode = CErrorArgument
                         AddText($"Invalid argument {lArgument.ArgumentValue} to parameter {lArgument.ArgumentName}!", Color.Red)
                         Return False
                    End If
               End If
               'Check for /FILESTOKEEP
               If mAppl.AH.Contains(CParameterFilestokeep) Then
                    lArgument = mAppl.AH.GetArgument(CParameterFilestokeep)
                    ' Same parsing rule as /DAYS: only a whole Int32 is accepted, otherwise
                    ' parsing stops with exit code 2.
                    If Int32.TryParse(lArgument.ArgumentValue, mFilesToKeep) = False Then
                         Environment.ExitCode = CErrorArgument
                         AddText($"Invalid argument {lArgument.ArgumentValue} to parameter {lArgument.ArgumentName}!", Color.Red)
                         Return False
                    End If
               End If

               If mAppl.AH.Contains(CParameterIgnorelastaccessed) Then
                    mIgnoreLastAccessed = True
               End If

               'Check for /Log
               If mAppl.AH.Contains(CParameterLog) Then
                    lArgument = mAppl.AH.GetArgument(CParameterLog)
                    ' Surrounding spaces are trimmed before the blank check, so a value made only
                    ' of spaces is rejected.
                    Dim lFileName As String = Trim$(lArgument.ArgumentValue)
                    If String.IsNullOrWhiteSpace(lFileName) Then
                         Environment.ExitCode = CErrorArgument
                         AddText($"Please specify a log file after {lArgument.ArgumentName}!", Color.Red)
                         Return False
                    End If
                    Log = True
                    ' /LOGDATE only matters together with /LOG; given alone it passes validation
                    ' and is otherwise ignored.
                    Dim lLogDate As Boolean = mAppl.AH.Contains(CParameterLogdate)
                    mLogger = New Common.Logger(lFileName, lLogDate, True, False)
               End If

               'Check for /Regex
               If mAppl.AH.Contains(CParameterRegex) Then
                    lArgument = mAppl.AH.GetArgument(CParameterRegex)
                    ' Only leading and trailing spaces are removed, and the pattern is not
                    ' otherwise checked here.
                    Dim lRegex As String = lArgument.ArgumentValue.Trim()
                    If Not (String.IsNullOrEmpty(lRegex)) Then
                         mFileMask = lRegex
                    Else
                         Environment.ExitCode = CErrorArgument
                         AddText($"Please specify a regex after {lArgument.ArgumentName}!", Color.Red)
                         Return False
                    End If
               End If

               'Check for /KeepRegex
               If mAppl.AH.Contains(CParameterKeepregex) Then
                    lArgument = mAppl.AH.GetArgument(CParameterKeepregex)
                    Dim lRegex As String = lArgument.ArgumentValue.Trim()
                    If Not (String.IsNullOrEmpty(lRegex)) Then
                         mFileKeepMask = lRegex
                    Else
                         Environment.ExitCode = CErrorArgument
                         AddText($"Please specify a regex after {lArgument.ArgumentName}!", Color.Red)
                         Return False
                    End If
               End If

               Return True
          End Function

          ''' <summary>
          ''' Returns False at the first switch not in this list, with exit code 2. Switches this
          ''' class never reads, such as SILENT or MINIMIZED, are listed so they pass.
          ''' </summary>
          Private Function AreAllArgumentsValid() As Boolean
               For Each lArgument As Common.Argument In mAppl.AH
                    Select Case lArgument.ArgumentName
                         Case CParameterPath,
                              CParameterTemp,
                              CParameterDump,
                              CParameterSubfolders,
                              CParameterNosub,
                              CParameterKeepfolders,
                              CParameterKeepreadonly,
                              CParameterDays,
                              CParameterIgnorelastaccessed,
                              CParameterTest,
                              CParameterSilent,
                              CParameterMinimized,
                              CParameterLog,
                              CParameterLogdate,
                              CParameterNoclose,
                              CParameterHideskipped,
                              CParameterFilestokeep,
                              CParameterQuestion,
                              CParameterHelp,
                              CParameterRegex,
                              CParameterKeepregex,
                              CParameterNoupdatecheck,
                              CParameterNodisclaimer,
                              CParameterDelayClose,
                              CParameterHideDetails
                              'Valid argument

                         Case Else
                              'Invalid argument
                              Environment.ExitCode = CErrorArgument
                              ' Shows the value when one was given, else the switch name: a switch
                              ' FOO with no value reports 'FOO', while FOO with the value bar
                              ' reports 'bar'.
                              Dim lValue As String = If(String.IsNullOrWhiteSpace(lArgument.ArgumentValue), lArgument.ArgumentName, lArgument.ArgumentValue)
                              AddText($"'{lValue}' is not a valid argument!", Color.Red)
                              Return False
                    End Select
               Next

               Return True
          End Function

          ''' <summary>
          ''' Builds one summary line with singular or plural wording, adding skipped and failed
          ''' parts only when their counts exceed zero. Example: 1 folder and 3 files totalling 2048
          ''' bytes, nothing skipped or failed, gives '1 folder deleted, 3 files deleted (2 kb)'.
          ''' </summary>
          Private Function CreateInformationAboutDeletedItems() As String
               Dim lDeletedInfo As New StringBuilder()
               If mFoldersDeleted = 1 Then
                    lDeletedInfo.Append($"{mFoldersDeleted} folder deleted, ")
               Else
                    lDeletedInfo.Append($"{mFoldersDeleted} folders deleted, ")
               End If

               If mFilesDeleted = 1 Then
                    lDeletedInfo.Append($"{mFilesDeleted} file deleted (")
               Else
                    lDeletedInfo.Append($"{mFilesDeleted} files deleted (")
               End If
               lDeletedInfo.Append(SizeAsText(mFileSizeDeleted) & ")")

               If (mFilesSkipped > 0) Then
                    lDeletedInfo.Append(", ")
                    If mFilesSkipped = 1 Then
                         lDeletedInfo.Append($"{mFilesSkipped} file skipped (")
                    Else
                         lDeletedInfo.Append($"{mFilesSkipped} files skipped (")
                    End If
                    lDeletedInfo.Append(SizeAsText(mFileSizeSkipped) & ")")
               End If

               If (mFilesNotDeleted > 0) Then
                    lDeletedInfo.Append(", ")
                    If mFilesNotDeleted = 1 Then
                         lDeletedInfo.Append($"{mFilesNotDeleted} error while trying to delete (")
                    Else
                         lDeletedInfo.Append($"{mFilesNotDeleted} errors while trying to delete (")
                    End If
                    lDeletedInfo.Append(SizeAsText(mFileSizeNotDeleted) & ")")
               End If

               Return lDeletedInfo.ToString()
          End Function

          ''' <summary>
          ''' Integer division rounds sizes down: 1023 gives '1023 bytes', 1536 gives '1 kb' and
          ''' 5,000,000 gives '4 Mb'. Anything of 1,048,576 bytes or more stays in Mb, with no
          ''' larger unit.
          ''' </summary>
          Private Function SizeAsText(pSize As Long) As String
               Try
                    If pSize < 1024 Then
                         Return $"{pSize} bytes"
                    ElseIf pSize < (1024L * 1024L) Then
                         Return $"{pSize \ 1024} kb"
                    Else
                         Return $"{pSize \ (1024 * 1024)} Mb"
                    End If
               Catch ex As Exception
                    Return String.Empty
               End Try
          End Function

          ''' <summary>
          ''' Checks the target before creating an EraseTree, then returns True once
          ''' EraseTree.EmptyFolder returns. Failures on single files inside it show up only in the
          ''' counters, not in this result.
          ''' </summary>
          Private Function EmptyFolder(pPath As String, pFileMask As String, pFileKeepMask As String, pDaysToKeep As Integer, pFilesToKeep As Integer, pIgnoreLastAccessed As Boolean) As Boolean
               Try
                    'Validate the incoming path
                    If ((String.IsNullOrWhiteSpace(pPath)) OrElse (Trim(pPath) = "\") OrElse (Trim(pPath) = "/")) Then
                         Environment.ExitCode = CErrorArgument
                         AddText($"Unsupported Dir: '{pPath}'", Color.Red)
                         Return False
                    End If

                    'Dir check
                    pPath = StringUtilities.CheckPathEnding(pPath)
                    ' Compares whole upper-cased strings after CheckPathEnding, so it blocks
                    ' exactly the C: root, the Windows directory and the system directory, not
                    ' their subfolders; the Windows directory itself is refused while its Temp
                    ' subfolder passes.
                    Dim lFolder As String = UCase$(pPath)
                    If lFolder = "C:\" OrElse lFolder = UCase$(StringUtilities.CheckPathEnding(mFU.GetWindowsDir())) OrElse lFolder = UCase$(StringUtilities.CheckPathEnding(FileUtilities.GetWindowsSystemDir())) Then
                         Environment.ExitCode = CErrorArgument
                         AddText($"Illegal Dir: '{pPath}'. That looks like a dangerous folder!", Color.Red)
                         Return False
                    End If

                    'Check if the folder exists
                    Dim lDir As New DirectoryInfo(pPath)
                    If lDir.Exists = False Then
                         Environment.ExitCode = CErrorArgument
                         AddText($"Directory not found: '{pPath}'", Color.Red)
                         Return False
                    End If

                    'We're ready to delete the files
                    mET = New EraseTree(pPath, mTestMode, mHideSkipped)
                    mET.EmptyFolder(pFileMask, pFileKeepMask, pDaysToKeep, pFilesToKeep, pIgnoreLastAccessed, mKeepFolders, mRecurseDirectories, mKeepReadOnly)
                    Return True
               Catch ex As Exception
                    ' The nested Try stops a failure while reporting from escaping; if it throws,
                    ' the function ends without Return and yields False, the Boolean default.
                    Try
                         Environment.ExitCode = CErrorExecution
                         LogError.ReportError(Me.GetType().FullName, MethodBase.GetCurrentMethod().Name, ex.Message, "", False)
                         AddText($"{Me.GetType.FullName}.{MethodBase.GetCurrentMethod().Name}: {ex.Message}", Color.Red)
                         Return False
                    Catch
                         'Don't do anything. At least we have tried to log the problem.
                    End Try
               End Try
          End Function

          ''' <summary>
          ''' Refuses only blank or missing paths before delegating to
          ''' EraseTree.RemoveEmptySubFolders. Unlike EmptyFolder, it does not compare against the
          ''' root or Windows folders, and only the keep-read-only option is passed on.
          ''' </summary>
          Private Function RemoveEmptySubFolders(pPath As String) As Boolean
               Try
                    'Validate the incoming path
                    If (String.IsNullOrWhiteSpace(pPath)) Then
                         Environment.ExitCode = CErrorArgument
                         AddText($"Unsupported Dir: '{pPath}'", Color.Red)
                         Return False
                    End If

                    'Check if the folder exists
                    Dim lDir As New DirectoryInfo(pPath)
                    If lDir.Exists = False Then
                         Environment.ExitCode = CErrorArgument
                         AddText($"Directory not found: '{pPath}'", Color.Red)
                         Return False
                    End If

                    'We're ready to delete the files
                    pPath = StringUtilities.CheckPathEnding(pPath)
                    mET = New EraseTree(pPath, mTestMode, mHideSkipped)
                    mET.RemoveEmptySubFolders(mKeepReadOnly)
                    Return True
               Catch ex As Exception
                    Try
                         Environment.ExitCode = CErrorExecution
                         LogError.ReportError(Me.GetType().FullName, MethodBase.GetCurrentMethod().Name, ex.Message, "", False)
                         AddText($"{Me.GetType.FullName}.{MethodBase.GetCurrentMethod().Name}: {ex.Message}", Color.Red)
                         Return False
                    Catch
                         'Don't do anything. At least we have tried to log
                    End Try
               End Try
          End Function

          ''' <summary>
          ''' A missing file is ignored with no message and no exit code. The file path is passed to
          ''' the EraseTree constructor in place of a folder, and EraseTree.RemoveOldFile receives
          ''' the age and read-only options.
          ''' </summary>
          Private Sub RemoveOldFile(pPath As String, pDaysToKeep As Integer, pIgnoreLastAccessed As Boolean)
               Try
                    If (String.IsNullOrWhiteSpace(pPath)) Then
                         Environment.ExitCode = CErrorArgument
                         AddText($"Unsupported Dir: '{pPath}'", Color.Red)
                         Return
                    End If

                    If File.Exists(pPath) Then
                         mET = New EraseTree(pPath, mTestMode, mHideSkipped)
                         mET.RemoveOldFile(pDaysToKeep, pIgnoreLastAccessed, mKeepReadOnly)
                    End If
               Catch ex As Exception
                    Try
                         Environment.ExitCode = CErrorExecution
                         LogError.ReportError(Me.GetType().FullName, MethodBase.GetCurrentMethod().Name, ex.Message, "", False)
                         AddText($"{Me.GetType.FullName}.{MethodBase.GetCurrentMethod().Name}: {ex.Message}", Color.Red)
                    Catch
                         'Don't do anything. At least we have tried to log
                    End Try
               End Try
          End Sub

          ''' <summary>
          ''' Adds a name check on top of EmptyFolder. After trailing backslashes are trimmed, the
          ''' upper-cased last name must be TEMP, TMP or 1 to 5, so a path ending in '\Temp\' passes
          ''' while 'C:\Data' is refused with exit code 2.
          ''' </summary>
          Private Function EmptyTempFolder(pPath As String, pFileMask As String, pFileKeepMask As String, pDaysToKeep As Integer, pFilesToKeep As Integer, pIgnoreLastAccessed As Boolean) As Boolean
               Try
                    If String.IsNullOrWhiteSpace(pPath) Then
                         Environment.ExitCode = CErrorArgument
                         AddText($"Unsupported Dir: '{pPath}'", Color.Red)
                         Return False
                    End If

                    'TMP dir check
                    Dim lFolder As String = UCase$(StringUtilities.ExtractFilename(StringUtilities.RTrimText(pPath, "\")))

                    '1-5 are Windows Safe Mode temp dirs
                    If lFolder <> CParameterTemp AndAlso lFolder <> "TMP" AndAlso lFolder <> "1" AndAlso lFolder <> "2" AndAlso lFolder <> "3" AndAlso lFolder <> "4" AndAlso lFolder <> "5" Then
                         Environment.ExitCode = CErrorArgument
                         AddText($"Unsupported TEMP Dir: '{pPath}'. It must end with TEMP or TMP!", Color.Red)
                         Return False
                    End If

                    Return EmptyFolder(pPath, pFileMask, pFileKeepMask, pDaysToKeep, pFilesToKeep, pIgnoreLastAccessed)
               Catch ex As Exception
                    Environment.ExitCode = CErrorExecution
                    LogError.ReportError(Me.GetType().FullName, MethodBase.GetCurrentMethod().Name, ex.Message, "", False)
                    AddText($"{Me.GetType.FullName}.{MethodBase.GetCurrentMethod().Name}: {ex.Message}", Color.Red)
                    Return False
               End Try
          End Function

#Region "Handlers events from EraseTree"
          ''' <summary>
          ''' Runs for each FileTreeChange from the current EraseTree; with /HIDEDETAILS the text is
          ''' dropped, but the counting handlers still run.
          ''' </summary>
          Private Sub mET_FileTreeChange(pText As String, pColor As Color) Handles mET.FileTreeChange
               Try
                    If Not (mDisplayInformationAboutEachFile) Then
                         Return
                    End If

                    AddText(pText, pColor)
               Catch ex As Exception
                    LogError.ReportError(Me.GetType().FullName, MethodBase.GetCurrentMethod().Name, ex.Message, "", False)
                    AddText($"{Me.GetType().FullName}.{MethodBase.GetCurrentMethod().Name}: {ex.Message}", Color.Red)
               End Try
          End Sub

          ''' <summary>
          ''' Status-bar text is suppressed by the same /HIDEDETAILS flag as the per-file messages.
          ''' </summary>
          Private Sub mET_UpdateStatusBar(pText As String) Handles mET.UpdateStatusBar
               Try
                    If Not (mDisplayInformationAboutEachFile) Then
                         Return
                    End If

                    UpdateStatusBar(pText)
               Catch ex As Exception
                    LogError.ReportError(Me.GetType().FullName, MethodBase.GetCurrentMethod().Name, ex.Message, "", False)
                    AddText($"{Me.GetType().FullName}.{MethodBase.GetCurrentMethod().Name}: {ex.Message}", Color.Red)
               End Try
          End Sub

          ''' <summary>
          ''' The count and size are updated first. The file name is logged only when /LOG created a
          ''' Logger and Dispose has not cleared Log. Each step has its own Try, so a failure in one
          ''' does not skip the other.
          ''' </summary>
          Private Sub mET_FileDeleted(pFile As String, pSize As Long) Handles mET.FileDeleted
               Try
                    mFilesDeleted += 1
                    mFileSizeDeleted += pSize
               Catch
                    'Don't do anything
               End Try

               Try
                    If mLog Then
                         If mLogger IsNot Nothing Then
                              mLogger.AddEntry(pFile)
                         End If
                    End If
               Catch ex As Exception
               End Try
          End Sub

          ''' <summary>
          ''' Feeds the 'errors while trying to delete' part of the summary; failed files are not
          ''' written to the log.
          ''' </summary>
          Private Sub mET_FileNotDeleted(pFile As String, pSize As Long) Handles mET.FileNotDeleted
               Try
                    mFilesNotDeleted += 1
                    mFileSizeNotDeleted += pSize
               Catch
                    'Don't do anything
               End Try
          End Sub

          ''' <summary>
          ''' Feeds the optional 'skipped' part of the summary; skipped files are not written to the
          ''' log.
          ''' </summary>
          Private Sub mET_FileSkipped(pFile As String, pSize As Long) Handles mET.FileSkipped
               Try
                    mFilesSkipped += 1
                    mFileSizeSkipped += pSize
               Catch
                    'Don't do anything
               End Try
          End Sub

          ''' <summary>
          ''' Counts folders only; folder sizes are not tracked, so the summary shows no size for
          ''' them.
          ''' </summary>
          Private Sub mET_FolderDeleted(pFolder As String) Handles mET.FolderDeleted
               Try
                    mFoldersDeleted += 1
               Catch
                    'Don't do anything
               End Try
          End Sub
#End Region

          ''' <summary>
          ''' Log is cleared whatever pDisposing is, the Logger is disposed only when called with
          ''' True, and mDisposedValue makes repeat calls do nothing.
          ''' </summary>
          Protected Overridable Overloads Sub Dispose(pDisposing As Boolean)
               If Not (mDisposedValue) Then

                    'Managed
                    Log = False
                    If pDisposing Then
                         If mLogger IsNot Nothing Then
                              mLogger.Dispose()
                         End If
                    End If

                    mLogger = Nothing
               End If
               mDisposedValue = True
          End Sub

          Private mDisposedValue As Boolean = False

          Public Overloads Sub Dispose() Implements IDisposable.Dispose
               ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
               Dispose(True)
               ' Tells the runtime not to finalize this object, since cleanup has already run.
               GC.SuppressFinalize(Me)
          End Sub
     End Class
End Namespace
