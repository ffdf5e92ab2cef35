' Runs the EraseTemp window from its command-line switches. Main creates the ArgumentHandler
' before frmMain, which receives this object and can reach the switches through AH. The HELP or ?
' switch then shows the help dialog and ends the process, SILENT or MINIMIZED set how the window
' starts, and Application.Run blocks until the form closes. Any failure on the way is logged with
' the step it reached and also ends the process. ShowAboutBox builds the switch list shown as
' help, and Dispose releases the form once Main has returned.
Namespace ElraVan.EraseTemp.FormsApp
Public Class Application
    Implements IDisposable

    Private mAH As ElraVan.Common.ArgumentHandler
    Private frm As EraseTemp.Forms.frmMain

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Reads the switches, then shows help or runs the main form until it closes. lStep and
    ''' lObjectName record the current step for the error text in the Catch.
    ''' </summary>
    Public Sub Main()
        Dim lStep As String = String.Empty
        Dim lObjectName As String = String.Empty
        Try
            lStep = "Create the ArgumentHandler Object"
            lObjectName = "ArgumentHandler"
            ' Created first, so AH already returns it if the frmMain constructor asks for it.
            mAH = New ElraVan.Common.ArgumentHandler

            lStep = "Create the AppMain Object"
            lObjectName = "frmMain"
            frm = New EraseTemp.Forms.frmMain(Me)

            lStep = "Check: ?"
            ' Or evaluates both checks; either switch on its own shows the help.
            If mAH.Contains("HELP") Or mAH.Contains("?") Then
                ' The help dialog is modal, and the End statement below then stops the process at
                ' once, so Common.Main never reaches Dispose on this path.
                ShowAboutBox()
                End
            End If

            lStep = "Set FormWindowState"
            ' SILENT wins over MINIMIZED: with both given, the window starts minimized and also
            ' has no taskbar button; with only MINIMIZED it stays in the taskbar.
            If mAH.Contains("SILENT") Then
                frm.WindowState = FormWindowState.Minimized
                frm.ShowInTaskbar = False
            Else
                If mAH.Contains("MINIMIZED") Then
                    frm.WindowState = FormWindowState.Minimized
                End If
            End If

            ' lObjectName stays "frmMain" from here on, so the error text names it for any later
            ' failure.
            lStep = "Show Form"
            ' Run shows frm and pumps messages until it closes, so the next line runs only after
            ' the window has been closed.
            System.Windows.Forms.Application.Run(frm)

            ' Restores the normal pointer after the message loop ends.
            Cursor.Current = Cursors.Default
        Catch ex As Exception
            Try
                ' For a failure while the window runs, the text reads CreateObject frmMain failed
                ' (Show Form): followed by the exception message. End then stops the process, and
                ' the empty inner Catch keeps a failure in the logging itself from escaping Main.
                Logging.LogError.ReportError(Me.GetType().FullName, Reflection.MethodBase.GetCurrentMethod.Name, "CreateObject " & lObjectName & " failed (" & lStep & "): " & ex.Message, "", False)
                End
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Friend access lets frmMain, which holds this object, read the parsed switches; it is Nothing
    ''' until Main has run its first step.
    ''' </summary>
    Friend ReadOnly Property AH As ElraVan.Common.ArgumentHandler
        Get
            Return mAH
        End Get
    End Property
    ''' <summary>
    ''' Builds the help text with one AddText call per line, in display order, and shows it modally,
    ''' owned by frm. Any exception is swallowed, so a help failure never propagates to Main.
    ''' </summary>
    Public Sub ShowAboutBox()
        Try
            Dim fAboutBox As New ElraVan.Common.frmAbout(frm)

            ' The runs of vbTab align the switch names with their descriptions, and Chr(34) puts a
            ' double quote around the example paths.
            fAboutBox.AddText("EraseTemp" & vbTab & vbTab & "[/Temp] [/Dump]")
            fAboutBox.AddText(vbTab & vbTab & vbTab & "[/Path:" & Chr(34) & "C:\Temp" & Chr(34) & "]")
            fAboutBox.AddText(vbTab & vbTab & vbTab & "[/Path:" & Chr(34) & "C:\Temp|C:\Temp2" & Chr(34) & "]")
            fAboutBox.AddText(vbTab & vbTab & vbTab & "[/SubFolders:" & Chr(34) & "C:\Download" & Chr(34) & "]")
            fAboutBox.AddText(vbTab & vbTab & vbTab & "[/SubFolders:" & Chr(34) & "C:\Download|C:\Download2" & Chr(34) & "]")
            fAboutBox.AddText(vbTab & vbTab & vbTab & "[/Days:2] [/FilesToKeep:3]")
            fAboutBox.AddText(vbTab & vbTab & vbTab & "[/KeepFolders] [/KeepReadOnly] [/NoSub]")
            fAboutBox.AddText(vbTab & vbTab & vbTab & "[/IgnoreLastAccessed]")
            fAboutBox.AddText(vbTab & vbTab & vbTab & "[/HideSkipped] [/HideDetails]")
            fAboutBox.AddText(vbTab & vbTab & vbTab & "[/RegEx:" & Chr(34) & ".*\.txt" & Chr(34) & "]")
            fAboutBox.AddText(vbTab & vbTab & vbTab & "[/KeepRegEx:" & Chr(34) & ".*\.txt" & Chr(34) & "]")
            fAboutBox.AddText(vbTab & vbTab & vbTab & "[/Log:" & Chr(34) & "C:\Log.txt" & Chr(34) & " [/LogDate]]")
            fAboutBox.AddText(vbTab & vbTab & vbTab & "[/Minimized] [/Silent]")
            fAboutBox.AddText(vbTab & vbTab & vbTab & "[/NoClose] [/DelayClose:10]")
            fAboutBox.AddText(vbTab & vbTab & vbTab & "[/NoUpdateCheck] [/NoDisclaimer]")
            fAboutBox.AddText(vbTab & vbTab & vbTab & "[/Test] [/?]")
            ' A single space adds a blank separator line between the usage, description and
            ' example blocks.
            fAboutBox.AddText(" ")
            fAboutBox.AddText("  /Temp" & vbTab & vbTab & vbTab & "Erase the default TEMP folder (Default)")
            fAboutBox.AddText("  /Dump" & vbTab & vbTab & vbTab & "Erase dump files (Default)")
            fAboutBox.AddText("  /Path" & vbTab & vbTab & vbTab & "Erase a specific folder")
            fAboutBox.AddText(vbTab & vbTab & vbTab & "(or list of folders separated by |)")
            fAboutBox.AddText("  /SubFolders" & vbTab & vbTab & "Removes emtpy subfolders")
            fAboutBox.AddText(vbTab & vbTab & vbTab & "(or list of folders separated by |)")
            fAboutBox.AddText("  /Days" & vbTab & vbTab & vbTab & "Days to keep (1 is default)")
            fAboutBox.AddText("  /FilesToKeep" & vbTab & vbTab & "Files to keep in each folder (0 is default)")
            fAboutBox.AddText("  /KeepFolders" & vbTab & vbTab & "Keeps subfolders but deletes the files")
            fAboutBox.AddText(vbTab & vbTab & vbTab & "(not for /SubFolders)")
            fAboutBox.AddText("  /KeepReadOnly" & vbTab & vbTab & "Keeps read only files and folders")
            fAboutBox.AddText("  /NoSub" & vbTab & vbTab & vbTab & "Don't delete files in subfolders")
            fAboutBox.AddText("  /IgnoreLastAccessed" & vbTab & "Only looks at last modified")
            fAboutBox.AddText("  /HideSkipped" & vbTab & vbTab & "Does not display skipped files")
            fAboutBox.AddText("  /HideDetails" & vbTab & vbTab & "Does not display information about files")
            fAboutBox.AddText("  /RegEx" & vbTab & vbTab & vbTab & "Delete only the files that matches the RegEx")
            fAboutBox.AddText("  /KeepRegEx" & vbTab & vbTab & "Keeps the files that matches the RegEx")
            fAboutBox.AddText("  /Log" & vbTab & vbTab & vbTab & "Logs the names of the deleted files")
            fAboutBox.AddText("  /LogDate" & vbTab & vbTab & "Adds date to the logfile")
            fAboutBox.AddText("  /Minimized" & vbTab & vbTab & "Run minimized")
            fAboutBox.AddText("  /Silent" & vbTab & vbTab & vbTab & "No output to the screen")
            fAboutBox.AddText("  /NoClose" & vbTab & vbTab & "Don't close the program automatically")
            fAboutBox.AddText("  /DelayClose" & vbTab & vbTab & "Delay (in seconds) before closing the program")
            fAboutBox.AddText(vbTab & vbTab & vbTab & "automatically ")
            fAboutBox.AddText("  /NoUpdateCheck" & vbTab & vbTab & _
                              "Override update check setting")
            fAboutBox.AddText("  /NoDisclaimer" & vbTab & vbTab & "No warning on first run")
            fAboutBox.AddText("  /Test" & vbTab & vbTab & vbTab & "Test mode, nothing will be deleted")
            fAboutBox.AddText("  /?" & vbTab & vbTab & vbTab & "This information")
            fAboutBox.AddText(" ")
            ' The examples show patterns as they are passed to /RegEx and /KeepRegEx, each
            ' followed by what it matches.
            fAboutBox.AddText("RegEx examples:")
            fAboutBox.AddText("1:" & vbTab & "\.xls ")
            fAboutBox.AddText(" ")
            fAboutBox.AddText("This is like " & Chr(34) & "*.xls" & Chr(34) & ". This will find files ending with " & Chr(34) & ".xls" & Chr(34) & " and files ending with " & Chr(34) & ".xlsx" & Chr(34) & ".")
            fAboutBox.AddText(" ")
            fAboutBox.AddText("2:" & vbTab & "\.mp3$ ")
            fAboutBox.AddText(" ")
            fAboutBox.AddText("$ indicates that the file should end with " & Chr(34) & ".mp3" & Chr(34) & ". This will not find " & Chr(34) & ".mp32" & Chr(34) & ".")
            fAboutBox.AddText(" ")
            fAboutBox.AddText("3:" & vbTab & "\.(doc|docx)$ ")
            fAboutBox.AddText(" ")
            fAboutBox.AddText("This will find files ending with " & Chr(34) & ".doc" & Chr(34) & " and " & Chr(34) & ".docx" & Chr(34) & ".")
            fAboutBox.AddText(" ")
            fAboutBox.AddText("4:" & vbTab & "^Backup of ")
            fAboutBox.AddText(" ")
            fAboutBox.AddText("^ indicates that the file should start with something. This will find files starting with " & Chr(34) & "Backup of" & Chr(34) & ".")
            fAboutBox.AddText(" ")
            fAboutBox.AddText("5:" & vbTab & "(?i)\.mp3$ ")
            fAboutBox.AddText(" ")
            fAboutBox.AddText("(?i) ignores case. This will find " & Chr(34) & ".MP3" & Chr(34) & " and " & Chr(34) & ".mp3" & Chr(34) & " and " & Chr(34) & ".Mp3" & Chr(34) & " etc...")
            fAboutBox.AddText("You can combine this with the list of extensions like:")
            fAboutBox.AddText("(?i)\.(doc|docx)$")
            fAboutBox.AddText(" ")

            ' ShowDialog blocks until the box is closed, which Main relies on before it ends the
            ' process.
            fAboutBox.ShowDialog()
        Catch ex As Exception
        End Try
    End Sub
#Region "IDisposable Support"
    ''' <summary>
    ''' Set once cleanup has run, so repeated Dispose calls do nothing more.
    ''' </summary>
    Private disposedValue As Boolean = False

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            ' Dispose() passes True, which releases the form before its reference is dropped; with
            ' False nothing is freed, but the flag is still set.
            If disposing Then
                ' Dispose managed state (managed objects).
                mAH = Nothing
                frm.Dispose()
                frm = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' Tells the runtime not to run a finalizer for this object, since cleanup has already
        ' happened.
        GC.SuppressFinalize(Me)
    End Sub
#End Region
#End Region
End Class
End Namespace
