' Main window of a temp-file eraser. On load it creates an EraseEngine with itself as the display
' target, reads switches from mAppl.AH (TEST, NODISCLAIMER, NOCLOSE, SILENT, DELAYCLOSE) and
' starts the engine on a background task. The engine and the version check write back through
' AddText and UpdateStatusBar, which marshal onto the UI thread with Invoke. After the run,
' Finished waits mDelayClose and closes the window unless it is pinned. mPinned and mFinished are
' shared between that task and the UI handlers, so unpinning after the run also closes the window.
' Menus toggle monthly update checks and a Run registry value for the current user or for all
' users.
Imports System.Reflection
Imports System.Threading
Imports System.Threading.Tasks
Imports ElraVan.EraseTemp.DisplayInformation
Imports ElraVan.EraseTemp.Erasing
Imports ElraVan.EraseTemp.FormsApp
Imports ElraVan.EraseTemp.Logging
Imports ElraVan.Common

Namespace ElraVan.EraseTemp.Forms
Partial Public Class frmMain
    Implements IDisplayInformation

    ''' <summary>
    ''' Three seconds in milliseconds. Used when DELAYCLOSE is absent or its value does not parse as
    ''' an integer.
    ''' </summary>
    Private Const DefaultDelayClose As Integer = 3000
    Dim mAppl As Application
    Dim mEraseEngine As EraseEngine
    ''' <summary>
    ''' When True, Finished neither waits nor closes. It is set by PinDown and imgPin_Click, and
    ''' read by Finished on the background task.
    ''' </summary>
    Dim mPinned As Boolean = False
    ''' <summary>
    ''' Set by Finished once its countdown has passed, so that a later unpin in imgPin_Click closes
    ''' the window at once.
    ''' </summary>
    Dim mFinished As Boolean = False
    ''' <summary>
    ''' Countdown before the automatic close, in milliseconds.
    ''' </summary>
    Dim mDelayClose As Integer = DefaultDelayClose

    Const cRunAtLogonCurrentUser As String = "HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Run"
    Const cRunAtLogonAllUsers As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Run"
    Const cRunAtLogonItem As String = "EraseTemp"
    ''' <summary>
    ''' Command stored in the Run value: the quoted path of the executing assembly followed by the
    ''' /Minimized, /NoUpdateCheck and /NoDisclaimer switches.
    ''' </summary>
    ReadOnly mRunAtLogonCommand As String = $"""{Assembly.GetExecutingAssembly.Location}"" /Minimized /NoUpdateCheck /NoDisclaimer"

    ''' <summary>
    ''' Drag state for moving the window by its client area. mStartDrag holds the last screen
    ''' position of the mouse.
    ''' </summary>
    Dim mDrag As Boolean = False
    Dim mStartDrag As Point


    Public Sub New(ByVal pAppl As Application)

        ' Errors from InitializeComponent are logged, and a failure in the logging itself is
        ' swallowed, so the constructor never throws.
        Try
            ' This call is required by the designer.
            InitializeComponent()

            mAppl = pAppl
        Catch ex As Exception
            Try
                LogError.ReportError(Me.GetType.FullName, MethodBase.GetCurrentMethod.Name, ex.Message, "", False)
            Catch ex2 As Exception

            End Try
        End Try

    End Sub

    Private Sub frmMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Names the current stage, so the message logged by the Catch at the end shows where
        ' loading stopped.
        Dim lStep As String = String.Empty

        Try
            lStep = "Create EraseEngine"
            mEraseEngine = New EraseEngine(mAppl, Me)

            lStep = "Check for test mode"
            ' The TEST switch forces test mode regardless of the first-run check below.
            If mAppl.AH.Contains("TEST") Then
                mEraseEngine.TestMode = True
            End If

            lStep = "Display basic info"
            AddText($"{System.Windows.Forms.Application.ProductName} V{System.Windows.Forms.Application.ProductVersion}")
            AddText(" ")
            LogError.WriteToEventLog($"{System.Windows.Forms.Application.ProductName} V{System.Windows.Forms.Application.ProductVersion} started{vbCrLf}{Command()}", EventLogEntryType.Information)

            lStep = "Center Form"
            SysUtilities.CenterForm(Me)

            lStep = "Version Check"
            Dim lMessage As String = String.Empty
            ' The disclaimer text is built only when NODISCLAIMER is absent; otherwise
            ' VersionCheck receives an empty message.
            If Not mAppl.AH.Contains("NODISCLAIMER") Then
                lMessage = "This program deletes old files in various Temp folders on your computer! This time the program will be started in test mode. (You can do this again with the /Test switch.) This runs the program without actually deleting any files! Do you want to continue?"
            End If
            Dim lVersion As New VersionCheck(lMessage)
            mnuToolsCheckForUpdatesEveryMonth.Checked = lVersion.GetMonthlyVersionCheck(False)
            mnuRunAtLogonCurrentUser.Checked = CheckRunAtLogonCurrentUser()
            mnuRunAtLogonAllUsers.Checked = CheckRunAtLogonAllUsers()

            ' On a first run without NODISCLAIMER, this forces test mode and adds NOCLOSE. It must
            ' come before the caption update and the NOCLOSE check below, so the caption shows
            ' test mode and the window starts pinned.
            If lVersion.FirstRun AndAlso Not mAppl.AH.Contains("NODISCLAIMER") Then
                mEraseEngine.TestMode = True
                mAppl.AH.Add("NOCLOSE", String.Empty)
            End If

            lStep = "Update caption"
            Text = Assembly.GetExecutingAssembly.GetName.Name
            If mEraseEngine.TestMode Then
                Text &= " - TESTMODE! Nothing will be deleted!"
            End If

            lStep = "Modify images"
            ' The images are converted in place. If either image is not a Bitmap, the cast throws
            ' and the outer Catch ends loading before any thread is started.
            CType(imgPinned.Image, Bitmap).MakeTransparent()
            CType(imgUnpinned.Image, Bitmap).MakeTransparent()

            lStep = "Set initial values"
            ' imgPin_Click decides the toggle direction by comparing against imgUnpinned.Image, so
            ' this assignment sets the unpinned starting state.
            imgPin.Image = imgUnpinned.Image
            mPinned = False
            mFinished = False

            If mAppl.AH.Contains("NOCLOSE") Then
                PinDown()
            End If

            lStep = "Detect silent mode"
            If mAppl.AH.Contains("SILENT") Then
                AddText("Enter silent mode")
                mEraseEngine.DisplayInformationAboutEachFile = False
            End If

            ' DELAYCLOSE is given in seconds and negative values are clamped to zero. For example,
            ' "5" gives 5000 ms, "-2" gives 0 and "abc" gives 3000.
            If mAppl.AH.Contains("DELAYCLOSE") Then
                Dim lValue As String = mAppl.AH.GetArgumentValue("DELAYCLOSE")
                Dim lTimeOut As Integer
                If Integer.TryParse(lValue, lTimeOut) Then
                    mDelayClose = Math.Max(lTimeOut, 0) * 1000
                Else
                    mDelayClose = DefaultDelayClose
                End If
            End If

            ' A clock before 2015 is treated as invalid. The engine is not run, and only the close
            ' countdown starts.
            If Now.Year < 2015 Then
                AddText("The current time of this computer is not valid!", Color.Red)
                lStep = "Start thread fail"
                StartFailThread()
            Else
                lStep = "Start thread execute"
                StartExecThread()
            End If
        Catch ex As Exception
            LogError.ReportError(Me.GetType.FullName, MethodBase.GetCurrentMethod.Name, $"{ex.Message}{vbCrLf}({lStep})", "", False)
        End Try
    End Sub

    ''' <summary>
    ''' Disposes the engine after the window closes. Clearing the field keeps a second Closed event
    ''' from disposing it twice.
    ''' </summary>
    Private Sub frmMain_Closed(ByVal sender As Object, e As EventArgs) Handles Me.Closed
        Try
            If Not mEraseEngine Is Nothing Then
                mEraseEngine.Dispose()
                mEraseEngine = Nothing
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Load runs on the UI thread, so the sleep blocks it for 100 ms. The task then runs Execute,
    ''' CheckNewVersion and Finished in that order. If Execute throws, the other two are skipped and
    ''' the window stays open with the error in red. Only a failure to start the task sets the exit
    ''' code.
    ''' </summary>
    Private Sub StartExecThread()
        Try
            'small delay to give windows time to draw
            Thread.Sleep(100)
            Task.Factory.StartNew(
                Sub()
                    Try
                        mEraseEngine.Execute()
                        CheckNewVersion()
                        Finished()
                    Catch ex As Exception
                        LogError.ReportError(Me.GetType.FullName, MethodBase.GetCurrentMethod.Name, ex.Message, "", False)
                        AddText($"{Me.GetType.FullName}.{MethodBase.GetCurrentMethod.Name}: {ex.Message}", Color.Red)
                    End Try
                End Sub
            )
        Catch ex As Exception
            Environment.ExitCode = EraseEngine.CErrorExecution
            LogError.ReportError(Me.GetType.FullName, MethodBase.GetCurrentMethod.Name, ex.Message, "", False)
            AddText($"{Me.GetType.FullName}.{MethodBase.GetCurrentMethod.Name}: {ex.Message}", Color.Red)
        End Try
    End Sub

    ''' <summary>
    ''' Used when the clock is invalid. It runs only the countdown, so the window still closes
    ''' automatically unless it is pinned.
    ''' </summary>
    Private Sub StartFailThread()
        Try
            'small delay to give windows time to draw
            Thread.Sleep(100)
            Task.Factory.StartNew(
                Sub()
                    Finished()
                End Sub
            )
        Catch ex As Exception
            LogError.ReportError(Me.GetType.FullName, MethodBase.GetCurrentMethod.Name, ex.Message, "", False)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the background task, so the sleep does not freeze the UI. mPinned is checked both
    ''' before and after the wait, which means pinning during the countdown cancels the close.
    ''' Division by 1000 is floating point, so 2500 ms shows "Closing in 2.5 seconds". Close is sent
    ''' through Invoke because the form must be closed on its UI thread.
    ''' </summary>
    Private Sub Finished()
        If Not mPinned Then
            AddText($"Closing in {mDelayClose / 1000} seconds")
            Thread.Sleep(mDelayClose)
        End If

        mFinished = True

        If Not mPinned Then
            Me.Invoke(
                Sub()
                    Close()
                End Sub
                )
        End If
    End Sub

    ''' <summary>
    ''' Black is the default colour for plain output lines.
    ''' </summary>
    Public Sub AddText(pText As String) Implements IDisplayInformation.AddText
        AddText(pText, Color.Black)
    End Sub

    Public Sub AddText(pText As String, pColor As Color) Implements IDisplayInformation.AddText
        Dim lText As String = pText
        Dim lColor As Color = pColor
        Static sLineCounter As Integer = 0

        Try
            Me.Invoke(
                Sub()
                    Try

                        If sLineCounter > 0 Then
                            If sLineCounter Mod 10000 = 0 Then
                                sLineCounter = 0                    'reset counter
                                tboOutput.Clear()                   'clear textbox
                            End If
                        End If

                        sLineCounter += 1

                        If IsNothing(lColor) Then
                            lColor = Color.Black
                        End If
                        ' Puts the caret at the end with an empty selection, so SelectionColor
                        ' applies only to the text inserted next.
                        tboOutput.SelectionStart = Len(Me.tboOutput.Text)
                        tboOutput.SelectionLength = 0
                        tboOutput.SelectionColor = lColor

                        ' Trailing line breaks are trimmed and exactly one is appended, so each
                        ' call adds one line. AddText(" ") therefore yields a blank line, while an
                        ' empty string adds nothing.
                        If lText <> "" Then
                            lText = StringUtilities.RTrimText(lText, vbCrLf) & vbCrLf
                        End If
                        tboOutput.SelectedText = lText

                    Catch ex As Exception
                        ' If formatted insertion fails, the whole box is replaced by this one
                        ' line.
                        tboOutput.Text = lText
                    End Try
                End Sub
                )
        Catch ex As Exception
            LogError.ReportError(Me.GetType.FullName, MethodBase.GetCurrentMethod.Name, ex.Message, "", False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes to the first panel of the status bar. Refresh repaints it immediately, even while the
    ''' caller keeps the thread busy.
    ''' </summary>
    Public Sub UpdateStatusBar(ByVal p_strText As String) Implements IDisplayInformation.UpdateStatusBar
        Try
            Me.Invoke(
                Sub()
                    Try
                        Me.sbInfo.Panels.Item(0).Text = p_strText
                        Me.sbInfo.Refresh()
                    Catch ex As Exception
                        LogError.ReportError(Me.GetType.FullName, MethodBase.GetCurrentMethod.Name, ex.Message, "", False)
                    End Try
                End Sub
                )
        Catch ex As Exception
            LogError.ReportError(Me.GetType.FullName, MethodBase.GetCurrentMethod.Name, ex.Message, "", False)
        End Try
    End Sub

    ''' <summary>
    ''' Marks the window pinned so Finished will not close it. Load calls it for NOCLOSE, and the
    ''' menu handlers call it before showing dialogs.
    ''' </summary>
    Public Sub PinDown()
        Try
            imgPin.Image = imgPinned.Image
            mPinned = True
            Refresh()
        Catch ex As Exception
            LogError.ReportError(Me.GetType.FullName, MethodBase.GetCurrentMethod.Name, ex.Message, "", False)
        End Try
    End Sub

    Private Sub imgPin_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles imgPin.Click
        Try
            ' Toggles by image reference. Unpinning after the run has finished closes the window
            ' immediately, because Finished already skipped its own close.
            If imgPin.Image.Equals(imgUnpinned.Image) Then
                imgPin.Image = imgPinned.Image
                mPinned = True
            Else
                imgPin.Image = imgUnpinned.Image
                mPinned = False

                If mFinished Then
                    Close()
                End If
            End If
        Catch ex As Exception
            LogError.ReportError(Me.GetType.FullName, MethodBase.GetCurrentMethod.Name, ex.Message, "", False)
        End Try
    End Sub

    Private Sub mnuFileExit_Click(sender As Object, e As EventArgs) Handles mnuFileExit.Click
        Try
            Close()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub mnuHelpAbout_Click(sender As Object, e As EventArgs) Handles mnuHelpAbout.Click
        Try
            PinDown()
            ' Pinning first keeps the countdown from closing the window behind the About box.
            mAppl.ShowAboutBox()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Called on the background task after Execute, and skipped when the engine's NoUpdateCheck is
    ''' set. The ShowInfo handler is attached only for the duration of ScheduleCheckNewVersion, so
    ''' its messages reach the output box through AddText.
    ''' </summary>
    Public Sub CheckNewVersion()
        If mEraseEngine.NoUpdateCheck Then Exit Sub

        Try
            Dim lNewVersion As New VersionCheck
            AddHandler lNewVersion.ShowInfo, AddressOf AddText
            lNewVersion.ScheduleCheckNewVersion()
            RemoveHandler lNewVersion.ShowInfo, AddressOf AddText
        Catch ex As Exception
            LogError.ReportError(Me.GetType.FullName, MethodBase.GetCurrentMethod.Name, ex.Message, "", False)
        End Try
    End Sub

    ''' <summary>
    ''' Manual update check on the UI thread. Finally restores the cursor even when the check
    ''' throws.
    ''' </summary>
    Private Sub mnuToolsCheckForUpdatesNow_Click(sender As Object, e As EventArgs) Handles mnuToolsCheckForUpdatesNow.Click
        Try
            Cursor = Cursors.WaitCursor
            PinDown()
            Dim lVersionCheck As New VersionCheck
            lVersionCheck.CheckNewVersion()
        Catch ex As Exception
            LogError.ReportError(Me.GetType.FullName, MethodBase.GetCurrentMethod.Name, ex.Message, "", False)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub mnuToolsCheckForUpdatesEveryMonth_Click(sender As Object, e As EventArgs) Handles mnuToolsCheckForUpdatesEveryMonth.Click
        Try
            Cursor = Cursors.WaitCursor
            PinDown()
            ' The menu check mark is flipped first, and its new value is then passed to
            ' SetMonthlyVersionCheck to be stored.
            mnuToolsCheckForUpdatesEveryMonth.Checked = Not mnuToolsCheckForUpdatesEveryMonth.Checked
            Dim lVersionCheck As New VersionCheck
            lVersionCheck.SetMonthlyVersionCheck(mnuToolsCheckForUpdatesEveryMonth.Checked)
        Catch ex As Exception
            Try
                LogError.ReportError(Me.GetType.FullName, MethodBase.GetCurrentMethod.Name, ex.Message, "", False)
            Catch ex1 As Exception
            End Try
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub mnuRunAtLogonCurrentUser_Click(sender As Object, e As EventArgs) Handles mnuRunAtLogonCurrentUser.Click
        Try
            Cursor = Cursors.WaitCursor
            PinDown()
            ' The check mark mirrors the registry state read at load, so a checked item means the
            ' Run value exists and a click offers to remove it.
            If mnuRunAtLogonCurrentUser.Checked Then
                RemoveRunAtLogonCurrentUser()
            Else
                AddRunAtLogonCurrentUser()
            End If
        Catch ex As Exception
            Try
                LogError.ReportError(Me.GetType.FullName, MethodBase.GetCurrentMethod.Name, ex.Message, "", False)
            Catch ex1 As Exception
            End Try
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub mnuRunAtLogonAllUsers_Click(sender As Object, e As EventArgs) Handles mnuRunAtLogonAllUsers.Click
        Try
            Cursor = Cursors.WaitCursor
            PinDown()
            If mnuRunAtLogonAllUsers.Checked Then
                RemoveRunAtLogonAllUsers()
            Else
                AddRunAtLogonAllUsers()
            End If
        Catch ex As Exception
            Try
                LogError.ReportError(Me.GetType.FullName, MethodBase.GetCurrentMethod.Name, ex.Message, "", False)
            Catch ex1 As Exception
            End Try
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Asks for confirmation and writes the Run value under HKEY_CURRENT_USER. The menu is checked
    ''' only when the write reports success; answering No changes nothing.
    ''' </summary>
    Private Sub AddRunAtLogonCurrentUser()
        Dim lResult As MsgBoxResult = MsgBox("Do you like to run EraseTemp automatically when you logon?", vbQuestion + vbYesNo)
        If lResult = vbYes Then
            Dim lSuccess As Boolean = RegUtilities.SetKeyValue(cRunAtLogonCurrentUser, cRunAtLogonItem, mRunAtLogonCommand)
            If Not lSuccess Then
                MsgBox("Unable to modify registry! Try running as administrator!")
            Else
                mnuRunAtLogonCurrentUser.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirror of AddRunAtLogonCurrentUser: deletes the value, and clears the check mark only after
    ''' a confirmed, successful delete.
    ''' </summary>
    Private Sub RemoveRunAtLogonCurrentUser()
        Dim lResult As MsgBoxResult = MsgBox("Do you like to remove EraseTemp from running automatically when you logon?", vbQuestion + vbYesNo)
        If lResult = vbYes Then
            Dim lSuccess As Boolean = RegUtilities.DeleteKeyValue(cRunAtLogonCurrentUser, cRunAtLogonItem)
            If Not lSuccess Then
                MsgBox("Unable to modify registry! Try running as administrator!")
            Else
                mnuRunAtLogonCurrentUser.Checked = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' The entry counts as present only when the stored value is non-empty. A missing value returns
    ''' the empty default and gives False.
    ''' </summary>
    Private Function CheckRunAtLogonCurrentUser() As Boolean
        Return Not String.IsNullOrEmpty(RegUtilities.GetKeyValue(cRunAtLogonCurrentUser, cRunAtLogonItem, String.Empty))
    End Function

    ''' <summary>
    ''' Same flow as the current-user variant, but under HKEY_LOCAL_MACHINE. Writing there normally
    ''' needs administrator rights, hence the failure message.
    ''' </summary>
    Private Sub AddRunAtLogonAllUsers()
        Dim lResult As MsgBoxResult = MsgBox("Do you like to run EraseTemp automatically when all users logon?", vbQuestion + vbYesNo)
        If lResult = vbYes Then
            Dim lSuccess As Boolean = RegUtilities.SetKeyValue(cRunAtLogonAllUsers, cRunAtLogonItem, mRunAtLogonCommand)
            If Not lSuccess Then
                MsgBox("Unable to modify registry! Try running as administrator!")
            Else
                mnuRunAtLogonAllUsers.Checked = True
            End If
        End If
    End Sub

    Private Sub RemoveRunAtLogonAllUsers()
        Dim lResult As MsgBoxResult = MsgBox("Do you like to remove EraseTemp from running automatically when all users logon?", vbQuestion + vbYesNo)
        If lResult = vbYes Then
            Dim lSuccess As Boolean = RegUtilities.DeleteKeyValue(cRunAtLogonAllUsers, cRunAtLogonItem)
            If Not lSuccess Then
                MsgBox("Unable to modify registry! Try running as administrator!")
            Else
                mnuRunAtLogonAllUsers.Checked = False
            End If
        End If
    End Sub

    Private Function CheckRunAtLogonAllUsers() As Boolean
        ' Same test as CheckRunAtLogonCurrentUser, applied to the all-users key.
        Return Not String.IsNullOrEmpty(RegUtilities.GetKeyValue(cRunAtLogonAllUsers, cRunAtLogonItem, String.Empty))
    End Function

    ''' <summary>
    ''' Only the left button starts a drag. MousePosition is in screen coordinates, so the stored
    ''' point stays valid while the form moves.
    ''' </summary>
    Private Sub frmMain_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                mStartDrag = MousePosition
                mDrag = True
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Moves the form by the mouse delta since the last event, then stores the new position so each
    ''' step is incremental. For example, moving from (100,200) to (110,195) adds 10 to Left and
    ''' subtracts 5 from Top.
    ''' </summary>
    Private Sub frmMain_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Dim lMousePos As Point

        Try
            If mDrag Then
                lMousePos = MousePosition
                Top += (lMousePos.Y - mStartDrag.Y)
                Left += (lMousePos.X - mStartDrag.X)
                mStartDrag = lMousePos
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only releasing the left button ends the drag, matching the button that started it.
    ''' </summary>
    Private Sub frmMain_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                mDrag = False
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
End Namespace
