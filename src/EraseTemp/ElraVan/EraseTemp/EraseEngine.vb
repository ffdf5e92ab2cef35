Option Explicit On
Option Strict On

Imports System.IO
Imports EraseTemp.ElraVan.Common

Namespace EraseTemp.ElraVan.EraseTemp
Class EraseEngine
  Implements IDisposable

  '#Region "Declares"
  Private m_Appl As Application
  ''' <summary>
  ''' All text and status output goes through this display.
  ''' </summary>
  Private m_DI As IDisplayInformation
  Private WithEvents m_FT As FileTree
  Private m_FU As New FileUtilities
  Private m_Logger As Logger

  ''' <summary>
  ''' These are argument names matched by Select Case in Execute and AreAllArgumentsValid. A name
  ''' must be in AreAllArgumentsValid's list for the run to proceed.
  ''' </summary>
  Public Const cPARAMETER_TEST As String = "TEST"
  Public Const cPARAMETER_PATH As String = "PATH"
  Public Const cPARAMETER_TEMP As String = "TEMP"
  Public Const cPARAMETER_DUMP As String = "DUMP"
  Public Const cPARAMETER_SUBFOLDERS As String = "SUBFOLDERS"
  Public Const cPARAMETER_KEEPFOLDERS As String = "KEEPFOLDERS"
  Public Const cPARAMETER_NOSUB As String = "NOSUB"
  Public Const cPARAMETER_KEEPREADONLY As String = "KEEPREADONLY"
  Public Const cPARAMETER_HIDESKIPPED As String = "HIDESKIPPED"
  Public Const cPARAMETER_DAYS As String = "DAYS"
  Public Const cPARAMETER_FILESTOKEEP As String = "FILESTOKEEP"
  Public Const cPARAMETER_IGNORELASTACCESSED As String = "IGNORELASTACCESSED"
  Public Const cPARAMETER_REGEX As String = "REGEX"
  Public Const cPARAMETER_LOG As String = "LOG"
  Public Const cPARAMETER_LOGDATE As String = "LOGDATE"
  Public Const cPARAMETER_SILENT As String = "SILENT"
  Public Const cPARAMETER_MINIMIZED As String = "MINIMIZED"
  Public Const cPARAMETER_NOCLOSE As String = "NOCLOSE"
  Public Const cPARAMETER_QUESTION As String = "?"
  Public Const cPARAMETER_HELP As String = "HELP"

  Private m_blnTestMode As Boolean = False
  Private m_blnLog As Boolean = False
  Private m_blnKeepFolders As Boolean = False
  Private m_blnRecurseDirectories As Boolean = True
  Private m_blnKeepReadOnly As Boolean = False
  Private m_blnHideSkipped As Boolean = False
  Private m_blnIgnoreLastAccessed As Boolean = False
  Private m_intFilesToKeep As Integer
  Private m_intDaysToKeep As Integer
  'Bug 75 in Code Project forum 
  Private m_strFileMask As String = String.Empty
  Private m_lngFoldersDeleted As Long = 0
  Private m_lngFilesDeleted As Long = 0
  Private m_lngFileSizeDeleted As Long = 0
  Private m_lngFilesNotDeleted As Long = 0
  Private m_lngFileSizeNotDeleted As Long = 0
  Private m_lngFilesSkipped As Long = 0
  Private m_lngFileSizeSkipped As Long = 0
  '#End Region

  '#Region "Initialize"
  ' A=>EraseEngine.New
  ' Does:      Initializes the Common routines
  ' Dependant: Common
  ' Called by: EraseTemp.Clean_TempDir, EraseTemp.Execute
  ' Date:      0000.00.00
  Public Sub New(ByVal p_objA As Application, ByVal p_objDI As IDisplayInformation)
    MyBase.New()
    m_Appl = p_objA
    m_DI = p_objDI
  End Sub
  '#End Region

  '#Region "Properties"
  Public Property TestMode() As Boolean
    Get
      Return m_blnTestMode
    End Get
    Set(ByVal Value As Boolean)
      m_blnTestMode = Value
    End Set
  End Property

  Public Property Log() As Boolean
    Get
      Return m_blnLog
    End Get
    Set(ByVal Value As Boolean)
      m_blnLog = Value
    End Set
  End Property
  '#End Region

  '#Region "General Methods"
  Private Sub AddText(ByVal p_strText As String)
    m_DI.AddText(p_strText)
  End Sub

  Private Sub AddText(ByVal p_strText As String, ByVal p_Color As System.Drawing.Color)
    m_DI.AddText(p_strText, p_Color)
  End Sub

  Private Sub UpdateStatusBar(ByVal p_strText As String)
    m_DI.UpdateStatusBar(p_strText)
  End Sub
  Friend Sub Execute()
    ' A=>EraseEngine.Execute
    ' Does:      Loads the Temp directory CSV files, expand the PATH, empty the Directories in the Temp directory
    ' Dependant: Common
    ' Called by: Erase_Temp.Main
    ' Calls:     EmptyFolder
    ' Date:      0000.00.00

    Dim objArgument As Argument
    Dim strArgument As String
    Dim strArgumentValue As String
    Dim strPath As String = String.Empty
    Dim strInfo As String
    Dim strWinDir As String

    Try
      ' In case the user removes these parameters from the command line (loaded from memory) we will 
      ' always add them back so that the script runs. Since a pattern for sorting out settings when the 
      ' program is left running in the background (not anymore because we spawn based on time) the values are 
      ' also stored in memory this way. Related to Change Request C00001
      ' The defaults TEMP and DUMP are always assumed
      m_intDaysToKeep = 1
      ' Together with the line above, this sets the limits to 1 day and 0 files. ParseArguments
      ' overwrites them only when DAYS or FILESTOKEEP is present.
      m_intFilesToKeep = 0

      Try
        ' The Windows directory needs a trailing backslash because "TEMP\" and the dump file names
        ' are appended to it. If it can't be read, the run stops before arguments are parsed.
        strWinDir = StringUtilities.CheckPathEnding(m_FU.GetWindowsDir)
      Catch
        AddText("Unable to retrieve a valid path to the directory Windows is installed in!", Color.Red)
        Exit Sub
      End Try
      ' This must run before the loop because it sets the flags, the mask, the day and file limits
      ' and the logger used by every cleanup step. It may also add TEMP and DUMP.
      ParseArguments()
      ' The function returns True only when every argument name is in its accepted list. Any
      ' unknown name stops the run before anything is deleted. The check runs after
      ' ParseArguments, so the TEMP and DUMP defaults added there are checked too.
      If AreAllArgumentsValid() = False Then Exit Sub

      ' Empty whatever path we wish to empty.
      For intCounter As Integer = 1 To m_Appl.AH.ArgumentCount
        objArgument = m_Appl.AH.GetArgument(intCounter)
        With objArgument
          strArgument = .ArgumentName
          strArgumentValue = .ArgumentValue
        End With

        Select Case strArgument
          Case cPARAMETER_PATH ' PATH:
            ' Empty a folder
            ' Will be avaiable as fromname space
            strPath = strArgumentValue
            If Trim(strPath) = "" Then
              AddText("Valid path not specified after /Path:", Color.Red)
              ' Exit Sub here also skips the summary and the event log entry, even when earlier
              ' arguments already deleted files.
              Exit Sub
            Else
              EmptyFolder(strPath, m_strFileMask, m_intDaysToKeep, m_intFilesToKeep, m_blnIgnoreLastAccessed)
            End If
          Case cPARAMETER_TEMP ' /TEMP
            ' Empty the C:\Temp and C:\Windows\Temp
            EmptyTempFolder(FileUtilities.GetTempDir(), m_strFileMask, m_intDaysToKeep, m_intFilesToKeep, m_blnIgnoreLastAccessed)
            ' The second folder is the Windows directory plus "TEMP\". EmptyTempFolder refuses it
            ' unless its last segment passes the TEMP name check.
            EmptyTempFolder(strWinDir & "TEMP\", m_strFileMask, m_intDaysToKeep, m_intFilesToKeep, m_blnIgnoreLastAccessed)
          Case cPARAMETER_DUMP ' /DUMP
            ' WIN95/98, delete:
            ' C:\Windows\Memory.dmp        RemoveOldFile
            ' C:\Windows\User.dmp          RemoveOldFile
            ' WIN 2000/XP, delete:
            ' C:\DOCUME~1\All Users\Dokument\DrWatson

            ' Date: 2004.09.06
            ' As requested in SIR 30
            Try
              ' The Common Documents shell folder is read from the registry and DrWatson is
              ' appended. A registry failure is reported, and the dump files below are still
              ' handled.
              strInfo = StringUtilities.CheckPathEnding(RegUtilities.GetKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders", "Common Documents", "")) & "DrWatson"
              ' Only a path longer than 10 characters is emptied. Days and files-to-keep are
              ' forced to 0 here, so the DAYS and FILESTOKEEP settings never apply to the DrWatson
              ' folder.
              If Len(strInfo) > 10 Then EmptyFolder(strInfo, m_strFileMask, 0, 0, m_blnIgnoreLastAccessed)
            Catch ex As Exception
              AddText(String.Format("Unable to locate and remove DrWatson files. ({0})", ex.Message), Color.Red)
            End Try
            ' Bug 30.2 was bogus as memory.dmp already is in the folder TEMP which is emptied initially the program runs (WinXP 4.5.0.4!)
            RemoveOldFile(strWinDir & "MEMORY.DMP", 0, m_blnIgnoreLastAccessed)
            ' Microsoft has withdrawn its support for Windows 2000.
            ' Because of this withdrawl the User.dmp is created with a privilege that does not allow EraseTemp to delete it.
            ' Minimize the DR Watson log file.
            ' http://support.microsoft.com/kb/875638
            RemoveOldFile(strWinDir & "USER.DMP", 0, m_blnIgnoreLastAccessed)

          Case cPARAMETER_SUBFOLDERS ' /SUBFOLDERS
            ' Empty a folder
            ' Will be avaiable as fromname space
            strPath = strArgumentValue
            If Trim(strPath) = "" Then
              AddText("Valid path not specified after /Subfolders:", Color.Red)
              Exit Sub
              's=>Bug 55 in Code Project Forum: Patterns on subfolders argument will cause abort
            Else
              ' Removing empty subfolders ignores the mask, DAYS, FILESTOKEEP and
              ' IGNORELASTACCESSED. Only test mode, hide-skipped and KEEPREADONLY reach FileTree
              ' here.
              RemoveEmptySubFolders(strPath)
            End If
        End Select
      Next

      ' Log Summary
      ' 0000.00.00 
      strInfo = CreateInformationAboutDeletedItems()
      AddText(strInfo)
      AddText(" ")
      ' The same summary also goes to the Windows event log as an Information entry.
      LogError.WriteToEventLog("EraseTemp ended" & vbNewLine & strInfo, EventLogEntryType.Information)

    Catch excError As Exception
      ' Errors are logged and shown in red. Any failure while reporting is swallowed, so Execute
      ' never throws to its caller.
      Try
        LogError.Log(Me.GetType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, excError.Message, "", False)
        AddText(String.Format("{0}.{1}: {2}", Me.GetType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, excError.Message), Color.Red)
      Catch
      End Try
    Finally
    End Try
  End Sub

  Private Sub ParseArguments()
    ' A=>EraseEngine.ParseArguments
    ' Does:      Parses the arguments and calls the appropriate procedure
    ' Dependant: Like
    ' Called by: EraseTemp.Execute
    ' Calls:     AddText
    ' Date:      0000.00.00
    ' Date:      2005.01.14, 2005.06.12
    ' 1.4.4: Looking for a New Line character instead of Trim (,)
    ' 1.6.0 Added support for RegEx mask
    Dim booLogDate As Boolean = False
    Dim objArgument As Argument
    Dim strLogFile As String
    Dim strRegEx As String = String.Empty

    ' If we don't use any of the options telling whats to be erased we add TEMP and DUMP to the arguments
    If m_Appl.AH.CheckArgumentKey(cPARAMETER_PATH) = False And _
    m_Appl.AH.CheckArgumentKey(cPARAMETER_TEMP) = False And _
    m_Appl.AH.CheckArgumentKey(cPARAMETER_SUBFOLDERS) = False And _
    m_Appl.AH.CheckArgumentKey(cPARAMETER_DUMP) = False Then
      ' The defaults are added only when none of PATH, TEMP, SUBFOLDERS and DUMP was given, so one
      ' explicit target replaces both defaults.
      m_Appl.AH.AddArgument(cPARAMETER_TEMP, "")
      m_Appl.AH.AddArgument(cPARAMETER_DUMP, "")
    End If

    If m_Appl.AH.CheckArgumentKey(cPARAMETER_TEST) Then m_blnTestMode = True
    If m_Appl.AH.CheckArgumentKey(cPARAMETER_KEEPFOLDERS) Then m_blnKeepFolders = True
    If m_Appl.AH.CheckArgumentKey(cPARAMETER_NOSUB) Then m_blnRecurseDirectories = False
    If m_Appl.AH.CheckArgumentKey(cPARAMETER_KEEPREADONLY) Then m_blnKeepReadOnly = True
    If m_Appl.AH.CheckArgumentKey(cPARAMETER_HIDESKIPPED) Then m_blnHideSkipped = True
    If m_Appl.AH.CheckArgumentKey(cPARAMETER_DAYS) Then
      objArgument = m_Appl.AH.GetArgument(cPARAMETER_DAYS)
      ' Val reads the leading number and gives 0 for non-numeric text. CInt rounds to even, so
      ' "2.5" becomes 2 and "3.7" becomes 4. A value beyond Integer range throws and ends Execute
      ' through its outer Catch.
      m_intDaysToKeep = CInt(Val(objArgument.ArgumentValue))
    End If
    If m_Appl.AH.CheckArgumentKey(cPARAMETER_FILESTOKEEP) Then
      objArgument = m_Appl.AH.GetArgument(cPARAMETER_FILESTOKEEP)
      m_intFilesToKeep = CInt(Val(objArgument.ArgumentValue))
    End If
    If m_Appl.AH.CheckArgumentKey(cPARAMETER_IGNORELASTACCESSED) Then m_blnIgnoreLastAccessed = True
    If m_Appl.AH.CheckArgumentKey(cPARAMETER_LOG) Then
      objArgument = m_Appl.AH.GetArgument(cPARAMETER_LOG)
      strLogFile = Trim(objArgument.ArgumentValue)
      ' An empty LOG value only disables logging with a message; the run continues.
      If strLogFile = "" Then
        AddText("Please specify a log file!", Color.Red)
        AddText(" ")
        Log = False
      Else
        Log = True
        If m_Appl.AH.CheckArgumentKey(cPARAMETER_LOGDATE) Then
          booLogDate = True
        Else
          booLogDate = False
        End If
        ' The logger is created only here. m_FT_FileDeleted writes to it only while Log is True
        ' and the logger exists.
        m_Logger = New Logger(strLogFile, booLogDate, True, False)
      End If
    End If
    If m_Appl.AH.CheckArgumentKey(cPARAMETER_REGEX) Then
      objArgument = m_Appl.AH.GetArgument(cPARAMETER_REGEX)
      strRegEx = objArgument.ArgumentValue.Trim()
      ' An empty or blank REGEX value leaves the mask as String.Empty.
      If Not String.IsNullOrEmpty(strRegEx) Then
        m_strFileMask = strRegEx
      End If
    End If
  End Sub

  Private Function AreAllArgumentsValid() As Boolean
    ' A=>EraseEngine.AreAllArgumentsValid
    ' Does:      Checks wether all arguments at the command-line are invalid or valid
    ' Dependant: Like
    ' Called by: EraseEngine.Execute
    ' Calls:     -
    ' Date:      0000.00.00
    ' 1.6.0 Added support for RegEx mask
    Dim objArgument As Argument
    Dim strArgument As String
    Dim strArgumentValue As String

    For intCounter As Integer = 1 To m_Appl.AH.ArgumentCount
      objArgument = m_Appl.AH.GetArgument(intCounter)
      With objArgument
        strArgument = .ArgumentName
        strArgumentValue = .ArgumentValue
      End With

      Select Case strArgument
        Case cPARAMETER_PATH, cPARAMETER_TEMP, cPARAMETER_DUMP, cPARAMETER_SUBFOLDERS, _
        cPARAMETER_NOSUB, cPARAMETER_KEEPFOLDERS, cPARAMETER_KEEPREADONLY, cPARAMETER_DAYS, cPARAMETER_IGNORELASTACCESSED, _
        cPARAMETER_TEST, cPARAMETER_SILENT, cPARAMETER_MINIMIZED, cPARAMETER_LOG, cPARAMETER_LOGDATE, cPARAMETER_NOCLOSE, cPARAMETER_HIDESKIPPED, _
        cPARAMETER_FILESTOKEEP, cPARAMETER_QUESTION, cPARAMETER_HELP, cPARAMETER_REGEX
          ' Do nothing. They are off course valid
        Case Else
          AddText(String.Format("{0} is not a valid argument!", strArgument), Color.Red)
          Return False
      End Select
    Next
    Return True
  End Function

  Private Function CreateInformationAboutDeletedItems() As String
    ' A=>EraseEngine.CreateInformationAboutDeletedItems
    ' Does:      Creates a nice string showing what was deleted and how much hard drive space was freed
    '            Properly displays how many files were SKIPPED and how many errors of NON-DELETION we have
    ' Dependant: System.String
    ' Called by: EraseEngine.Execute
    ' Calls:     EraseEngine.SizeAsText
    ' Date:      0000.00.00
    ' 1.2.3
    Dim objSB As New System.Text.StringBuilder

    ' Log Summary
    ' 0000.00.00 
    ' Create Information
    If m_lngFoldersDeleted = 1 Then
      ' The singular form is used only for exactly 1; 0 and 2 or more take the plural.
      objSB.Append(m_lngFoldersDeleted & " folder deleted, ")
    Else
      objSB.Append(m_lngFoldersDeleted & " folders deleted, ")
    End If
    If m_lngFilesDeleted = 1 Then
      objSB.Append(m_lngFilesDeleted & " file deleted (")
    Else
      objSB.Append(m_lngFilesDeleted & " files deleted (")
    End If
    objSB.Append(SizeAsText(m_lngFileSizeDeleted) & ")")
    ' Skipped and error parts appear only when their count is above 0. Folders and files deleted
    ' are always shown, for example "0 folders deleted, 3 files deleted (1 kb)".
    If m_lngFilesSkipped > 0 Then
      objSB.Append(", ")
      If m_lngFilesSkipped = 1 Then
        objSB.Append(m_lngFilesSkipped & " file skipped (")
      Else
        objSB.Append(m_lngFilesSkipped & " files skipped (")
      End If
      objSB.Append(SizeAsText(m_lngFileSizeSkipped) & ")")
    End If
    If m_lngFilesNotDeleted > 0 Then
      ' Files were locked and not deleted
      objSB.Append(", ")
      If m_lngFilesNotDeleted = 1 Then
        objSB.Append(m_lngFilesNotDeleted & " error while trying to delete (")
      Else
        objSB.Append(m_lngFilesNotDeleted & " errors while trying to delete (")
      End If
      objSB.Append(SizeAsText(m_lngFileSizeNotDeleted) & ")")
    End If

    ' Return the information
    Return objSB.ToString
  End Function

  Private Function SizeAsText(ByVal p_lngSize As Long) As String
    ' A=>EraseEngine.SizeAsText
    ' Does:      Return Size as Text
    ' Dependant: -
    ' Called by: EraseEngine.CreateInformationAboutDeletedItems
    ' Calls:     -
    ' Date:      0000.00.00
    ' 1.2.3
    Try
      ' Integer division truncates. For example 1536 gives "1 kb" and 5,000,000 gives "4 Mb".
      If p_lngSize < 1024 Then
        Return p_lngSize & " bytes"
      ElseIf p_lngSize < 1024 * 1024 Then
        Return (p_lngSize \ 1024) & " kb"
      Else
        Return (p_lngSize \ (1024 * 1024)) & " Mb"
      End If
    Catch excError As Exception
      ' On failure the size part of the summary is left blank rather than aborting it.
      Return ""
    End Try
  End Function

  Private Sub EmptyFolder(ByVal p_strPath As String, _
  ByVal p_strFileMask As String, _
  ByVal p_intDaysToKeep As Integer, _
  ByVal p_intFilesToKeep As Integer, _
  ByVal p_blnIgnoreLastAccessed As Boolean)
    ' A=>EraseEngine.EmptyFolder
    ' Does:      Delete the directory and all files and subdirectories
    ' Dependant: FileTree
    ' Called by: EraseEngine.Execute, EraseEngine.EmptyTempFolder
    ' Calls:     -
    ' Date:      0000.00.00
    Try
      If Trim(p_strPath) = "" Then
        AddText(String.Format("Illegal Dir: '{0}'", p_strPath), Color.Red)
        Exit Sub
      Else
        ' A=>Test to see that p_strPath has a valid ending
        p_strPath = StringUtilities.CheckPathEnding(p_strPath)

        ' j=>Bug 112 job
        ' Do not empty folders designated as the C:\ or Windows\System(32)\ folder as this is too dangerous [SIR 10]
        If UCase(p_strPath) = "C:\" Or UCase(p_strPath) = UCase(StringUtilities.CheckPathEnding(m_FU.GetWindowsDir())) Or UCase(p_strPath) = UCase(StringUtilities.CheckPathEnding(FileUtilities.GetWindowsSystemDir())) Then
          AddText(String.Format("Illegal Dir: '{0}'. That looks like a dangerous folder!", p_strPath), Color.Red)
          Exit Sub
        Else
          ' Each call builds a new FileTree into m_FT, and WithEvents rebinds the handlers to it.
          ' The counters live in this engine, so they add up across every PATH, TEMP, DUMP and
          ' SUBFOLDERS step in one run.
          m_FT = New FileTree(p_strPath, "", m_blnTestMode, m_blnHideSkipped)
          m_FT.EmptyFolder(p_strFileMask, p_intDaysToKeep, p_intFilesToKeep, p_blnIgnoreLastAccessed, m_blnKeepFolders, m_blnRecurseDirectories, m_blnKeepReadOnly)
        End If
      End If
    Catch excError As Exception
      Try
        LogError.Log(Me.GetType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, excError.Message, "", False)
        AddText(String.Format("{0}.{1}: {2}", Me.GetType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, excError.Message), Color.Red)
      Catch
      End Try
    End Try
  End Sub

  Private Sub RemoveEmptySubFolders(ByVal p_strPath As String)
    Try
      If Trim(p_strPath) = "" Then
        AddText(String.Format("Illegal Dir: '{0}'", p_strPath), Color.Red)
        Exit Sub
      Else
        p_strPath = StringUtilities.CheckPathEnding(p_strPath)
        m_FT = New FileTree(p_strPath, "", m_blnTestMode, m_blnHideSkipped)
        m_FT.RemoveEmptySubFolders(m_blnKeepReadOnly)
      End If
    Catch excError As Exception
      Try
        LogError.Log(Me.GetType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, excError.Message, "", False)
        AddText(String.Format("{0}.{1}: {2}", Me.GetType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, excError.Message), Color.Red)
      Catch
      End Try
    End Try
  End Sub

  Private Sub RemoveOldFile(ByVal p_strPath As String, _
  ByVal p_intDaysToKeep As Integer, _
  ByVal p_blnIgnoreLastAccessed As Boolean)
    ' A=>EraseEngine.RemoveOldFile
    ' Does:      Delete the old file
    ' Dependant: FileTree
    ' Called by: EraseEngine.Execute
    ' Calls:     -
    ' Date:      0000.00.00
    Try
      If Trim(p_strPath) = "" Then
        AddText(String.Format("Illegal Dir: '{0}'", p_strPath), Color.Red)
        Exit Sub
      Else
        ' The path is treated as a single file, so no trailing backslash is added, unlike
        ' EmptyFolder.
        m_FT = New FileTree(p_strPath, "", m_blnTestMode, m_blnHideSkipped)
        m_FT.RemoveOldFile(p_intDaysToKeep, p_blnIgnoreLastAccessed, m_blnKeepReadOnly)
      End If
    Catch excError As Exception
      Try
        LogError.Log(Me.GetType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, excError.Message, "", False)
        AddText(String.Format("{0}.{1}: {2}", Me.GetType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, excError.Message), Color.Red)
      Catch
      End Try
    End Try
  End Sub

  Private Sub EmptyTempFolder(ByVal p_strPath As String, _
  ByVal p_strFileMask As String, _
  ByVal p_intDaysToKeep As Integer, _
  ByVal p_intFilesToKeep As Integer, _
  ByVal p_blnIgnoreLastAccessed As Boolean)
    ' A=>EraseEngine.EmptyTempFolder
    ' Does:      Calls EmptyFolder if the user calls for the Temp folder
    ' Dependant: Common
    ' Called by: EraseEngine.Execute
    ' Calls:     EraseEngine.EmptyFolder
    ' Date:      0000.00.00
    Dim strTemp As String
    Try
      If Trim(p_strPath) = "" Then
        AddText(String.Format("Illegal Dir: '{0}'", p_strPath), Color.Red)
        Exit Sub
      Else
        ' This takes the last path segment, with trailing backslashes removed, in upper case. For
        ' example "...\Local\Temp\" gives "TEMP" and "...\Temp\2\" gives "2"; only TEMP, 1, 2 and
        ' 3 are accepted.
        strTemp = UCase(StringUtilities.ExtractFilename(StringUtilities.RTrimText(p_strPath, "\")))
        ' j=>Bug 106 job using corrected job for "Bug 85". Was before "(lngPos <> 4))"
        If strTemp <> cPARAMETER_TEMP And strTemp <> "1" And strTemp <> "2" And strTemp <> "3" Then
          AddText(String.Format("Illegal TEMP Dir: '{0}'. It must end with TEMP!", p_strPath), Color.Red)
          Exit Sub
        Else
          EmptyFolder(p_strPath, p_strFileMask, p_intDaysToKeep, p_intFilesToKeep, p_blnIgnoreLastAccessed)
        End If
      End If
    Catch excError As Exception
      Try
        LogError.Log(Me.GetType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, excError.Message, "", False)
        AddText(String.Format("{0}.{1}: {2}", Me.GetType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, excError.Message), Color.Red)
      Catch
      End Try
    End Try
  End Sub

  ''' <summary>
  ''' FileTree messages are forwarded to the display with the colour FileTree chose.
  ''' </summary>
  Private Sub m_FT_FileTreeChange(ByVal strText As String, ByVal Color As System.Drawing.Color) Handles m_FT.FileTreeChange
    ' A=>EraseEngine.m_FT_FileTreeChange
    ' Does:      Reports changes in file tree
    ' Dependant: FileTree
    ' Called by: m_FT
    ' Calls:     EraseEngine.AddText
    ' Date:      0000.00.00
    Try
      AddText(strText, Color)
    Catch excError As Exception
      Try
        LogError.Log(Me.GetType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, excError.Message, "", False)
        AddText(String.Format("{0}.{1}: {2}", Me.GetType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, excError.Message), System.Drawing.Color.Red)
      Catch
      End Try
    End Try
  End Sub

  Private Sub m_FT_UpdateStatusBar(ByVal strText As String) Handles m_FT.UpdateStatusBar
    Try
      UpdateStatusBar(strText)
    Catch excError As Exception
      Try
        LogError.Log(Me.GetType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, excError.Message, "", False)
        AddText(String.Format("{0}.{1}: {2}", Me.GetType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, excError.Message), Color.Red)
      Catch
      End Try
    End Try
  End Sub

  Private Sub m_FT_FileDeleted(ByVal p_strFile As String, ByVal p_lngSize As Long) Handles m_FT.FileDeleted
    ' A=>EraseEngine.m_FT_FileDeleted
    ' Does:      Adds file to the file counter
    ' Dependant: FileTree
    ' Called by: m_FT
    ' Calls:     EraseEngine.Log
    ' Date:      0000.00.00
    Try
      m_lngFilesDeleted += 1
      m_lngFileSizeDeleted += p_lngSize
    Catch excError As Exception

    End Try
    ' Counting and logging sit in separate Try blocks, so a logger failure never loses the count.
    ' All errors are swallowed so FileTree is never interrupted by this handler.
    Try
      If m_blnLog = True Then
        If m_Logger IsNot Nothing Then m_Logger.AddEntry(p_strFile)
      End If
    Catch excError As Exception

    End Try
  End Sub

  Private Sub m_FT_FileNotDeleted(ByVal p_strFile As String, ByVal p_lngSize As Long) Handles m_FT.FileNotDeleted
    ' A=>EraseEngine.m_FT_FileNotDeleted
    ' Does:      Adds file to (not deleted) file counter
    ' Dependant: FileTree
    ' Called by: m_FT
    ' Calls:     -
    ' Date:      0000.00.00
    Try
      m_lngFilesNotDeleted += 1
      m_lngFileSizeNotDeleted += p_lngSize
    Catch excError As Exception

    End Try
  End Sub

  Private Sub m_FT_FileSkipped(ByVal p_strFile As String, ByVal p_lngSize As Long) Handles m_FT.FileSkipped
    ' A=>EraseEngine.m_FT_FileSkipped
    ' Does:      Adds file to the skipped file counter
    ' Dependant: FileTree
    ' Called by: m_FT
    ' Calls:     -
    ' Date:      0000.00.00
    Try
      m_lngFilesSkipped += 1
      m_lngFileSizeSkipped += p_lngSize
    Catch excError As Exception

    End Try
  End Sub

  Private Sub m_FT_FolderDeleted(ByVal p_strFolder As String) Handles m_FT.FolderDeleted
    ' A=>EraseEngine.m_FT_FolderDeleted
    ' Does:      Adds folder to the variable m_lngFoldersDeleted
    ' Dependant: FileTree
    ' Called by: m_FT
    ' Calls:     -
    ' Date:      0000.00.00
    Try
      m_lngFoldersDeleted += 1
    Catch excError As Exception

    End Try
  End Sub
  '#End Region

#Region " IDisposable Support "
  ' Do not change or add Overridable to these methods.
  ' Put cleanup code in Dispose(ByVal disposing As Boolean).
  Private disposedValue As Boolean = False        ' To detect redundant calls

  ' IDisposable
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    ' Turning Log off first makes m_FT_FileDeleted skip the logger if FileTree events arrive after
    ' disposal.
    If Not Me.disposedValue Then
      Me.Log = False
      If disposing Then
        If m_Logger IsNot Nothing Then m_Logger.Dispose()
      End If
      m_Logger = Nothing
    End If
    ' The flag is set on every call, so a second Dispose does nothing.
    Me.disposedValue = True
  End Sub

  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region

End Class
End Namespace
