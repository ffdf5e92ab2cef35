' Drives the program's startup. It parses the command line into an ArgumentHandler and builds the
' main form, passing this object to it. For HELP or ? it shows a usage dialog and ends the
' process; otherwise it runs the form's message loop, minimized when asked. sWhat and sWho record
' the current step, so a failure anywhere in Main is logged with that step before the process
' ends. Dispose releases the argument handler and the form once Main returns.
Option Explicit On
Option Strict On

Imports System.IO

Imports System.Reflection

Imports EraseTemp.ElraVan.Common

Namespace EraseTemp.ElraVan.EraseTemp
Friend Class Application
    Implements IDisposable

    ''' <summary>
    ''' Both are public, so code given this instance, such as frmMain which receives it in its
    ''' constructor, can reach them.
    ''' </summary>
    Public AH As New ArgumentHandler
    Public frm As frmMain

    Public Sub Main()

        ' sWhat names the current step and sWho the object being created; both are set before each
        ' step so the outer Catch can report where Main failed.
        Dim sWhat As String = String.Empty
        Dim sWho As String = String.Empty

        Try

            sWhat = "Create the ArgumentHandler Object"
            sWho = "ArgumentHandler"
            AH = New ArgumentHandler

            sWhat = "Parse command line"
            ' A parse failure is logged and not rethrown, so startup goes on with whatever
            ' arguments AH holds.
            Try
                AH.ParseCommandLine(Command())
            Catch 'Could get here if there is some non printable characters coming from command()
                LogError.Write(Me.GetType.FullName, MethodInfo.GetCurrentMethod().Name(), "Unable to parse commandline!", "", True)
            End Try

            sWhat = "Create the AppMain Object"
            sWho = "frmMain"
            ' The form is created before the help check because ShowAboutBox passes it to
            ' frmAbout.
            frm = New frmMain(Me)

            sWhat = "Check: ?"
            ' Or evaluates both checks; End stops the process once the dialog closes, so
            ' Application.Run is never reached.
            If AH.CheckArgumentKey("HELP") Or AH.CheckArgumentKey("?") Then
                ShowAboutBox()
                End
            End If

            sWhat = "Set FormWindowState"
            ' SILENT both minimizes the form and hides it from the taskbar, whatever MINIMIZED
            ' says; MINIMIZED alone only minimizes; with neither, the form opens in its default
            ' state.
            If Not AH.CheckArgumentKey("SILENT") Then
                If AH.CheckArgumentKey("MINIMIZED") Then
                    frm.WindowState = FormWindowState.Minimized
                End If
            Else
                frm.WindowState = FormWindowState.Minimized
                frm.ShowInTaskbar = False
            End If

            sWhat = "Show Form"
            ' Blocks until the main form closes.
            System.Windows.Forms.Application.Run(frm)

            Windows.Forms.Cursor.Current = Cursors.Default

        Catch ex As Exception

            ' If LogError.Write throws here, the inner Catch discards it and End is skipped, so
            ' Main just returns.
            Try
                LogError.Write(Me.GetType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, "CreateObject " & sWho & " failed (" & sWhat & "): " & ex.Message, "", False)
                End

            Catch exFatal As Exception
            End Try

        End Try

    End Sub

    ''' <summary>
    ''' Fills a frmAbout with the usage text one line at a time and shows it modally; any exception
    ''' is discarded.
    ''' </summary>
    Public Sub ShowAboutBox()

        Try
            ' This local frm hides the field, so Me.frm is needed to pass the main form.
            Dim frm As New frmAbout(Me.frm)

            frm.AddText("EraseTemp" & vbTab & vbTab & "[/Temp] [/Dump] [/Path:""C:\Temp""] ")
            frm.AddText(vbTab & vbTab & vbTab & "[/SubFolders:""C:\Download""]")
            frm.AddText(vbTab & vbTab & vbTab & "[/Days:2] [/FilesToKeep:3]")
            frm.AddText(vbTab & vbTab & vbTab & "[/KeepFolders] [/KeepReadOnly] [/NoSub]")
            frm.AddText(vbTab & vbTab & vbTab & "[/IgnoreLastAccessed] [/HideSkipped]")
            frm.AddText(vbTab & vbTab & vbTab & "[/RegEx:"".*\.txt""]")
            frm.AddText(vbTab & vbTab & vbTab & "[/Log:""C:\Log.txt"" [/LogDate]]")
            frm.AddText(vbTab & vbTab & vbTab & "[/Minimized] [/Silent]")
            frm.AddText(vbTab & vbTab & vbTab & "[/NoClose] [/Test] [/?]")
            frm.AddText(" ")
            frm.AddText("  /Temp" & vbTab & vbTab & vbTab & "Erase the default TEMP folder (Default)")
            frm.AddText("  /Dump" & vbTab & vbTab & vbTab & "Erase dump and DrWatson files (Default)")
            frm.AddText("  /Path" & vbTab & vbTab & vbTab & "Erase a specific folder")
            frm.AddText("  /SubFolders" & vbTab & vbTab & "Removes emtpy subfolders")
            frm.AddText("  /Days" & vbTab & vbTab & vbTab & "Days to keep (1 is default)")
            frm.AddText("  /FilesToKeep" & vbTab & vbTab & "Files to keep in each folder (0 is default)")
            frm.AddText("  /KeepFolders" & vbTab & vbTab & "Keeps subfolders but deletes the files")
            frm.AddText(vbTab & vbTab & vbTab & "(not for /SubFolders)")
            frm.AddText("  /KeepReadOnly" & vbTab & vbTab & "Keeps read only files and folders")
            frm.AddText("  /NoSub" & vbTab & vbTab & vbTab & "Don't delete files in subfolders")
            frm.AddText("  /IgnoreLastAccessed" & vbTab & "Only looks at last modified")
            frm.AddText("  /HideSkipped" & vbTab & vbTab & "Does not display skipped files")
            frm.AddText("  /RegEx" & vbTab & vbTab & vbTab & "Delete only the files that matches the RegEx")
            frm.AddText("  /Log" & vbTab & vbTab & vbTab & "Logs the names of the deleted files")
            frm.AddText("  /LogDate" & vbTab & vbTab & "Adds date to the logfile")
            frm.AddText("  /Minimized" & vbTab & vbTab & "Run minimized")
            frm.AddText("  /Silent" & vbTab & vbTab & vbTab & "No output to the screen")
            frm.AddText("  /NoClose" & vbTab & vbTab & "Don't close the program automatically")
            frm.AddText("  /Test" & vbTab & vbTab & vbTab & "Test mode, nothing will be deleted")
            frm.AddText("  /?" & vbTab & vbTab & vbTab & "This information")

            frm.ShowDialog()

        Catch ex As Exception
        End Try

    End Sub

#Region " IDisposable Support "
    ''' <summary>
    ''' Set after the first call, so later calls to Dispose release nothing again.
    ''' </summary>
    Private disposedValue As Boolean = False

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                AH = Nothing
                frm.Dispose()
                frm = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Dispose has already done the cleanup, so the object is taken out of finalization.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
End Namespace
