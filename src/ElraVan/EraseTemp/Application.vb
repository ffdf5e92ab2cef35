' Reads the command-line switches, builds the main form and either shows a usage dialog and ends
' the process, or sets the window state and runs the form until it closes. The instance passes
' itself to frmMain, and the parsed switches and the form are kept in public fields. Each setup
' step first records a label in Msg and Obj, so a failure can be logged with the step it happened
' in. Dispose releases the form once the message loop has returned.
Namespace ElraVan.EraseTemp
Class Application
  Implements IDisposable

  ''' <summary>
  ''' Public and set before frmMain is constructed, so the instance handed to the form already holds
  ''' the parsed switches.
  ''' </summary>
  Public AH As ElraVan.Common.ArgumentHandler
  Public frm As frmMain

  Sub Main()
    ' Msg and Obj are overwritten before each step, so the catch handler names the last step
    ' reached; e.g. a throw in the frmMain constructor is logged as "CreateObject frmMain failed
    ' (Create the AppMain Object): ...".
    Dim Msg As String = String.Empty
    Dim Obj As String = String.Empty
    Try
      Msg = "Create the ArgumentHandler Object"
      Obj = "ArgumentHandler"
      AH = New ElraVan.Common.ArgumentHandler
      Msg = "Create the AppMain Object"
      Obj = "frmMain"
      ' Created before the help check because ShowAboutBox passes frm to the about dialog.
      frm = New frmMain(Me)
      Msg = "Check: ?"
      ' Or evaluates both calls. Either switch shows the help and End stops the process at once,
      ' so the form loop never starts and the caller's Dispose is not reached.
      If AH.Contains("HELP") Or AH.Contains("?") Then
        ShowAboutBox()
        End
      End If
      Msg = "Set FormWindowState"
      ' SILENT is tested first, so when both switches are given the window is minimized and also
      ' left out of the taskbar.
      If AH.Contains("SILENT") Then
        frm.WindowState = FormWindowState.Minimized
        frm.ShowInTaskbar = False
      ElseIf AH.Contains("MINIMIZED") Then
        frm.WindowState = FormWindowState.Minimized
      End If
      Msg = "Show Form"
      ' Blocks until the form closes; only then do the following lines run.
      System.Windows.Forms.Application.Run(frm)
      Cursor.Current = System.Windows.Forms.Cursors.Default
    Catch ex As Exception
      Try
        ' Wrapped in its own Try so an exception from logging is swallowed. In that case End is
        ' skipped and Main simply returns to its caller.
        LogError.ReportError(Me.GetType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, "CreateObject " & Obj & " failed (" & Msg & "): " & ex.Message, "", False)
        End
      Catch err As Exception

      End Try
    End Try
  End Sub

  ''' <summary>
  ''' Builds the usage text one line at a time and shows it modally. Any exception is swallowed, so
  ''' the caller still goes on to End.
  ''' </summary>
  Sub ShowAboutBox()
    Try
      Dim fAbout As New ElraVan.Common.frmAbout(frm)
      fAbout.AddText("EraseTemp" & vbTab & vbTab & "[/Temp] [/Dump] [/Path:""C:\Temp""] ")
      fAbout.AddText(vbTab & vbTab & vbTab & "[/SubFolders:""C:\Download""]")
      fAbout.AddText(vbTab & vbTab & vbTab & "[/Days:2] [/FilesToKeep:3]")
      fAbout.AddText(vbTab & vbTab & vbTab & "[/KeepFolders] [/KeepReadOnly] [/NoSub]")
      fAbout.AddText(vbTab & vbTab & vbTab & "[/IgnoreLastAccessed] [/HideSkipped]")
      fAbout.AddText(vbTab & vbTab & vbTab & "[/RegEx:"".*\.txt""]")
      fAbout.AddText(vbTab & vbTab & vbTab & "[/KeepRegEx:"".*\.txt""]")
      fAbout.AddText(vbTab & vbTab & vbTab & "[/Log:""C:\Log.txt"" [/LogDate]]")
      fAbout.AddText(vbTab & vbTab & vbTab & "[/Minimized] [/Silent]")
      fAbout.AddText(vbTab & vbTab & vbTab & "[/NoClose] [/NoUpdateCheck]")
      fAbout.AddText(vbTab & vbTab & vbTab & "[/NoDisclaimer]")
      fAbout.AddText(vbTab & vbTab & vbTab & "[/Test] [/?]")
      fAbout.AddText(" ")
      fAbout.AddText("  /Temp" & vbTab & vbTab & vbTab & "Erase the default TEMP folder (Default)")
      fAbout.AddText("  /Dump" & vbTab & vbTab & vbTab & "Erase dump and DrWatson files (Default)")
      fAbout.AddText("  /Path" & vbTab & vbTab & vbTab & "Erase a specific folder")
      fAbout.AddText("  /SubFolders" & vbTab & vbTab & "Removes emtpy subfolders")
      fAbout.AddText("  /Days" & vbTab & vbTab & vbTab & "Days to keep (1 is default)")
      fAbout.AddText("  /FilesToKeep" & vbTab & vbTab & "Files to keep in each folder (0 is default)")
      fAbout.AddText("  /KeepFolders" & vbTab & vbTab & "Keeps subfolders but deletes the files")
      fAbout.AddText(vbTab & vbTab & vbTab & "(not for /SubFolders)")
      fAbout.AddText("  /KeepReadOnly" & vbTab & vbTab & "Keeps read only files and folders")
      fAbout.AddText("  /NoSub" & vbTab & vbTab & vbTab & "Don't delete files in subfolders")
      fAbout.AddText("  /IgnoreLastAccessed" & vbTab & "Only looks at last modified")
      fAbout.AddText("  /HideSkipped" & vbTab & vbTab & "Does not display skipped files")
      fAbout.AddText("  /RegEx" & vbTab & vbTab & vbTab & "Delete only the files that matches the RegEx")
      fAbout.AddText("  /KeepRegEx" & vbTab & vbTab & "Keeps the files that matches the RegEx")
      fAbout.AddText("  /Log" & vbTab & vbTab & vbTab & "Logs the names of the deleted files")
      fAbout.AddText("  /LogDate" & vbTab & vbTab & "Adds date to the logfile")
      fAbout.AddText("  /Minimized" & vbTab & vbTab & "Run minimized")
      fAbout.AddText("  /Silent" & vbTab & vbTab & vbTab & "No output to the screen")
      fAbout.AddText("  /NoClose" & vbTab & vbTab & "Don't close the program automatically")
      fAbout.AddText("  /NoUpdateCheck" & vbTab & vbTab & "Override update check setting")
      fAbout.AddText("  /NoDisclaimer" & vbTab & vbTab & "No warning on first run")
      fAbout.AddText("  /Test" & vbTab & vbTab & vbTab & "Test mode, nothing will be deleted")
      fAbout.AddText("  /?" & vbTab & vbTab & vbTab & "This information")
      fAbout.AddText(" ")
      fAbout.AddText("RegEx examples:")
      fAbout.AddText("1:" & vbTab & ".*\.xls ")
      fAbout.AddText(" ")
      fAbout.AddText("This is like ""*.xls"". This will find files ending with "".xls"" and files ending with "".xlsx"".")
      fAbout.AddText(" ")
      fAbout.AddText("2:" & vbTab & ".mp3$ ")
      fAbout.AddText(" ")
      fAbout.AddText("$ indicates that the file should end with "".mp3"". This will not find "".mp32"".")
      fAbout.AddText(" ")
      fAbout.AddText("3:" & vbTab & ".(doc|docx)$ ")
      fAbout.AddText(" ")
      fAbout.AddText("This will find files ending with "".doc"" and "".docx"".")
      fAbout.AddText(" ")
      fAbout.AddText("4:" & vbTab & "^Backup of ")
      fAbout.AddText(" ")
      fAbout.AddText("^ indicates that the file should start with something. This will find files starting with ""Backup of"".")
      fAbout.AddText(" ")
      fAbout.AddText("5:" & vbTab & "(?i).mp3$ ")
      fAbout.AddText(" ")
      fAbout.AddText("(?i) ignores case. This will find "".MP3"" and "".mp3"" and "".Mp3"" etc...")
      fAbout.AddText("You can combine this with the list of extensions like:")
      fAbout.AddText("(?i).(doc|docx)$")
      fAbout.AddText(" ")
      fAbout.ShowDialog()
    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' Set after the first Dispose call, so later calls release nothing again.
  ''' </summary>
  Private disposedValue As Boolean = False        ' To detect redundant calls

  ' IDisposable
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    ' Dispose(False) only marks the object as disposed. Managed fields are released only when
    ' disposing is True.
    If Not Me.disposedValue Then
      If disposing Then
        AH = Nothing
        frm.Dispose()
        frm = Nothing
      End If
    End If
    Me.disposedValue = True
  End Sub

#Region " IDisposable Support "
  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region

End Class
End Namespace
