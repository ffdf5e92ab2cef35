' Runs the erase engine behind a small output window and ends the program once the work is over,
' unless the user has pinned the window open. On load the form creates the engine and reads the
' TEST and NOCLOSE switches. It then starts a background thread that either runs the engine and a
' scheduled version check, or, when the system clock looks invalid, skips straight to finishing.
' The worker thread reaches the controls only through AddText and UpdateStatusBar, which pass the
' call to the UI thread with Invoke using delegates built in the constructor. m_blnPinned and
' m_blnFinished are shared by both threads: Finished sets the finished flag and ends the process
' if unpinned, and unpinning after that closes the form.
#Region " Namespaces "
Imports EraseTemp.ElraVan.Common
#End Region
Namespace EraseTemp.ElraVan.EraseTemp
Partial Friend Class frmMain
   Implements IDisplayInformation

#Region " Members "
   ''' <summary>
   ''' Set in the constructor and needed by Load for the argument checks (AH) and by the About menu.
   ''' </summary>
   Private m_Appl As Application
   Private m_EraseEngine As EraseEngine
   ''' <summary>
   ''' When True, Finished leaves the window open. It is set by PinDown, by the pin image click and
   ''' by every menu action that opens something.
   ''' </summary>
   Private m_blnPinned As Boolean = False
   ''' <summary>
   ''' Set only by Finished on the worker thread, so a later click that unpins the window can close
   ''' the form.
   ''' </summary>
   Private m_blnFinished As Boolean = False

   Public Delegate Sub AddTheTextHandler(ByVal strText As String, ByVal Color As System.Drawing.Color)
   Public Delegate Sub UpdateTheStatusBarHandler(ByVal strText As String)
   ''' <summary>
   ''' Bound in the constructor. If construction fails before this, they stay Nothing, and the
   ''' Invoke calls that use them throw and are silently swallowed.
   ''' </summary>
   Private _onAddText As AddTheTextHandler
   Private _onUpdateStatusBar As UpdateTheStatusBarHandler
#End Region

#Region " Constructor "
   Public Sub New(ByVal objA As Application)
      MyBase.New()

      'This call is required by the Windows Form Designer.
      Try
         InitializeComponent()
         m_Appl = objA
         _onAddText = New AddTheTextHandler(AddressOf AddTheText)
         _onUpdateStatusBar = New UpdateTheStatusBarHandler(AddressOf UpdateTheStatusBar)
      Catch
         Try
            ' Constructor errors are logged but not rethrown, so the form can exist with m_Appl
            ' unset, and Load will then fail at its first step.
            LogError.ProcessError(Me.GetType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, Err.Number, Err.Description, "", False)
         Catch ex As Exception
         End Try
      End Try

      'Add any initialization after the InitializeComponent() call

   End Sub
#End Region

#Region " Form-Handlers "
   Private Sub frmMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
      ' strStep names the current step so the catch block can append it to the logged error. For
      ' example, a failure in MakeTransparent is logged with "(Modify images)".
      Dim strStep As String = String.Empty
      Try
         strStep = "Create EraseEngine"
         m_EraseEngine = New EraseEngine(m_Appl, Me)
         strStep = "Check for test mode"
         ' Test mode is set before any thread starts, and it also decides which warning text
         ' VersionCheck receives below.
         If m_Appl.AH.CheckArgumentKey("TEST") = True Then
            m_EraseEngine.TestMode = True
         End If

         strStep = "Update caption"
         Me.Text = Reflection.Assembly.GetExecutingAssembly.GetName.Name
         strStep = "Display basic info"
         AddText(System.Windows.Forms.Application.ProductName & " V" & System.Windows.Forms.Application.ProductVersion)
         AddText(" ")
         ' Command() appends the raw command line to the event log entry.
         LogError.WriteToEventLog(System.Windows.Forms.Application.ProductName & " V" & System.Windows.Forms.Application.ProductVersion & " started" & ControlChars.NewLine & Command(), EventLogEntryType.Information)

         strStep = "Center Form"
         SysUtilities.CenterForm(Me)

         '- VersionCheck
         strStep = "Version Check"
         Dim strQuestion As String
         If m_EraseEngine.TestMode = True Then
            strQuestion = "This program deletes old files in various Temp folders on your computer! Are you really sure you want to continue?"
         Else
            strQuestion = "This program deletes old files in various Temp folders on your computer! Before running the program ""for real"" you should try it out on your system with the /Test switch. This runs the program without actually deleting any files! Are you really sure you want to continue without /Test?"
         End If
         Dim objVC As New VersionCheck(strQuestion)
         ' The menu check mark is initialised from VersionCheck's stored monthly setting.
         Me.mnuToolsCheckForUpdatesEveryMonth.Checked = objVC.GetMonthlyVersionCheck(False)

         strStep = "Modify images"
         CType(Me.imgPinned.Image, Bitmap).MakeTransparent()
         CType(Me.imgUnpinned.Image, Bitmap).MakeTransparent()

         strStep = "Set initial values"
         ' The window starts unpinned. NOCLOSE pins it before the worker starts, so Finished will
         ' leave it open.
         Me.imgPin.Image = Me.imgUnpinned.Image
         m_blnPinned = False
         m_blnFinished = False

         If m_Appl.AH.CheckArgumentKey("NOCLOSE") = True Then
            PinDown()
         End If

         ' A clock earlier than 2007 skips the erase entirely. The fail thread still goes through
         ' Finished, so the program ends after the delay unless pinned.
         If Now.Year < 2007 Then
            AddText("The current time of this computer is not valid!", Color.Red)
            strStep = "Start thread fail"
            StartFailThread()

         Else
            '- Start the work woo-hoo
            strStep = "Start thread execute"
            StartExecThread()

         End If

      Catch
         Try
            LogError.ProcessError(Me.GetType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, Err.Number, Err.Description & ControlChars.NewLine & "(" & strStep & ")", "", False)
         Catch ex As Exception
         End Try
      End Try


   End Sub

   Private Sub frmMain_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
      Try
         ' The reference is cleared after Dispose, so the engine is not disposed twice.
         If Not m_EraseEngine Is Nothing Then
            m_EraseEngine.Dispose()
            m_EraseEngine = Nothing
         End If
      Catch ex As Exception
      End Try
   End Sub

   Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
      Try
         ' Keeps the pin image at the right edge with the same margin as the text box's left
         ' offset. The text box fills the width up to the pin and the height down to the status
         ' bar. Example: client width 500, tboOutput.Left 8 and imgPin.Width 24 give imgPin.Left
         ' 468 and a text box width of 468 - 16 = 452. Math.Abs keeps the results non-negative on
         ' a very small window.
         imgPin.Left = Math.Abs(Me.ClientSize.Width - tboOutput.Left - imgPin.Width)
         tboOutput.Width = Math.Abs(imgPin.Left - (tboOutput.Left * 2))
         tboOutput.Height = Math.Abs(Me.ClientSize.Height - sbInfo.Height - tboOutput.Top - tboOutput.Left)
      Catch ex As Exception
      End Try
   End Sub
#End Region

#Region " Methods "
   Private Sub StartExecThread()
      Try
         'Reduce load on processor
         Threading.Thread.Sleep(100)

         Dim tExecute As New Threading.Thread(AddressOf Execute)
         ' A background thread does not keep the process alive after the form closes.
         tExecute.IsBackground = True
         tExecute.Name = "Execute"
         tExecute.Start()
      Catch
         Try
            LogError.ProcessError(Me.GetType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, Err.Number, Err.Description, "", False)
         Catch ex As Exception
         End Try
      Finally
      End Try
   End Sub

   ''' <summary>
   ''' Runs on the worker thread in this order: erase, then the scheduled version check, then
   ''' Finished. If an exception occurs, it is logged and shown in red, and Finished is skipped, so
   ''' the window stays open.
   ''' </summary>
   Friend Sub Execute()

      Try
         m_EraseEngine.Execute()
         CheckNewVersion()
         Finished()
      Catch ex As Exception
         Try
            LogError.ProcessError(Me.GetType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, Err.Number, Err.Description, "", False)
            Me.AddText(Me.GetType.FullName & ".Execute: " & Err.Number & ": " & Err.Description, Color.Red)
         Catch
         End Try
      End Try

   End Sub
   Private Sub StartFailThread()
      Try
         'Reduce load on processor
         Threading.Thread.Sleep(100)

         Dim tExecute As New Threading.Thread(AddressOf Fail)
         tExecute.IsBackground = True
         ' The fail thread reuses the name "Execute".
         tExecute.Name = "Execute"
         tExecute.Start()
      Catch
         Try
            LogError.ProcessError(Me.GetType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, Err.Number, Err.Description, "", False)
         Catch ex As Exception
         End Try
      Finally
      End Try
   End Sub

   Private Sub Fail()

      Finished()

   End Sub

   Private Sub Finished()
      ' This runs on the worker thread. The three-second pause leaves the output readable, and
      ' gives time to pin, before End terminates the whole application.
      Threading.Thread.Sleep(3000)
      m_blnFinished = True
      If m_blnPinned = False Then
         End
      End If
   End Sub

#End Region

#Region " IDisplayInformation "
   Public Sub AddText(ByVal p_strText As String) Implements IDisplayInformation.AddText
      Try
         ' Uncoloured messages are written in black.
         AddText(p_strText, Color.Black)
      Catch ex As Exception
      End Try
   End Sub
   Public Sub AddText(ByVal p_strText As String, ByVal p_Color As Color) Implements IDisplayInformation.AddText
      Try
         ' Invoke runs AddTheText on the UI thread and blocks the caller until the text is added.
         ' Failures, for example when the form's handle no longer exists, are ignored.
         Me.Invoke(_onAddText, New Object() {p_strText, p_Color})
      Catch ex As Exception
      End Try
   End Sub
   Private Sub AddTheText(ByVal p_strText As String, ByVal p_Color As Color)
      Try
         If IsNothing(p_Color) Then p_Color = Color.Black
         ' The caret moves to the end with an empty selection, so SelectionColor applies only to
         ' the appended text.
         tboOutput.SelectionStart = Len(tboOutput.Text)
         tboOutput.SelectionLength = 0
         tboOutput.SelectionColor = p_Color
         If p_strText <> "" Then
            ' Non-empty text goes through RTrimText with NewLine and then gets one NewLine added.
            ' So AddText(" ") in Load yields a line holding a single space, and an empty string is
            ' inserted unchanged.
            p_strText = StringUtilities.RTrimText(p_strText, ControlChars.NewLine) & ControlChars.NewLine
         End If
         tboOutput.SelectedText = p_strText
      Catch
         Try
            ' This fallback replaces the entire output with the last message.
            tboOutput.Text = p_strText
         Catch ex As Exception
         End Try
      End Try
   End Sub
#End Region

#Region " IDisplayStatus "
   Public Sub UpdateStatusBar(ByVal p_strText As String) Implements IDisplayInformation.UpdateStatusBar
      Try
         ' Uses the same UI-thread marshalling as AddText.
         Me.Invoke(_onUpdateStatusBar, New Object() {p_strText})
      Catch ex As Exception
      End Try
   End Sub
   Private Sub UpdateTheStatusBar(ByVal p_strText As String)
      Try
         Me.sbInfo.Panels.Item(0).Text = p_strText
         Me.sbInfo.Refresh()
      Catch
         Try
            LogError.ProcessError(Me.GetType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, Err.Number, Err.Description, "", False)
         Catch ex As Exception
         End Try
      End Try
   End Sub
#End Region

#Region " PinDown "
   Public Sub PinDown() Implements IDisplayInformation.PinDown
      Try
         Me.imgPin.Image = Me.imgPinned.Image
         m_blnPinned = True
         ' DoEvents processes pending window messages so the pinned image repaints right away.
         System.Windows.Forms.Application.DoEvents()
      Catch ex As Exception
      End Try
   End Sub
   Private Sub imgPin_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles imgPin.Click
      Try
         ' The toggle is decided by the image currently shown rather than by m_blnPinned.
         If Me.imgPin.Image.Equals(Me.imgUnpinned.Image) = True Then
            Me.imgPin.Image = Me.imgPinned.Image
            m_blnPinned = True
         Else
            Me.imgPin.Image = Me.imgUnpinned.Image
            m_blnPinned = False
            ' Once the work is done, unpinning closes the form instead of waiting for Finished.
            If m_blnFinished = True Then Me.Close()
         End If
      Catch ex As Exception
      End Try
   End Sub
#End Region

#Region " menu "
   Private Sub mnuFileExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileExit.Click
      Try
         Me.Close()
      Catch ex As Exception
      End Try
   End Sub
   Private Sub mnuHelpAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpAbout.Click
      Try
         ' Pinning first keeps Finished from ending the program while the About box is open.
         PinDown()
         m_Appl.ShowAboutBox()
      Catch ex As Exception
      End Try
   End Sub

   Public Sub CheckNewVersion()
      Try
         Dim objVC As New VersionCheck
         ' The handler is attached only for this scheduled check, so its ShowInfo messages reach
         ' the output box. It is removed right after.
         AddHandler objVC.ShowInfo, AddressOf AddText
         objVC.ScheduleCheckNewVersion()
         RemoveHandler objVC.ShowInfo, AddressOf AddText
      Catch
         ' Unlike the other handlers, this logging call is not guarded, so a logging failure
         ' propagates to Execute's catch block.
         LogError.ProcessError(Me.GetType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, Err.Number, Err.Description, "", False)
      End Try
   End Sub
   Private Sub mnuToolsCheckForUpdatesNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuToolsCheckForUpdatesNow.Click
      Try
         Me.Cursor = Cursors.WaitCursor
         PinDown()
         Dim objVC As New VersionCheck
         objVC.CheckNewVersion()
      Catch
         LogError.ProcessError(Me.GetType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, Err.Number, Err.Description, "", False)
      Finally
         Me.Cursor = Cursors.Default
      End Try
   End Sub
   Private Sub mnuToolsCheckForUpdatesEveryMonth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuToolsCheckForUpdatesEveryMonth.Click
      Try
         Me.Cursor = Cursors.WaitCursor
         PinDown()
         ' The new check state is flipped first and then stored as the monthly setting.
         Me.mnuToolsCheckForUpdatesEveryMonth.Checked = Not Me.mnuToolsCheckForUpdatesEveryMonth.Checked
         Dim objVC As New VersionCheck
         objVC.SetMonthlyVersionCheck(Me.mnuToolsCheckForUpdatesEveryMonth.Checked)
      Catch
         Try
            LogError.ProcessError(Me.GetType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, Err.Number, Err.Description, "", False)
         Catch ex As Exception
         End Try
      Finally
         Me.Cursor = Cursors.Default
      End Try
   End Sub
#End Region

#Region " Drag window "
   ''' <summary>
   ''' Drag state lets the borderless window be moved by dragging its client area with the left
   ''' button.
   ''' </summary>
   Private m_blnDrag As Boolean = False
   Private m_ptStartDrag As Point
   Private Sub frmMain_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
      Try
         If e.Button = Windows.Forms.MouseButtons.Left Then
            m_ptStartDrag = Control.MousePosition
            m_blnDrag = True
         End If
      Catch
      End Try
   End Sub
   Private Sub frmMain_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
      Try
         If m_blnDrag = True Then
            Dim ptCurrent As Point = Control.MousePosition
            ' The form moves by the mouse delta since the last event, then the reference point
            ' advances. Example: a start point of (100,100) and a current point of (110,95) move
            ' the form 10 right and 5 up.
            Me.Top = Me.Top + ptCurrent.Y - m_ptStartDrag.Y
            Me.Left = Me.Left + ptCurrent.X - m_ptStartDrag.X
            m_ptStartDrag = ptCurrent
         End If
      Catch
      End Try
   End Sub
   Private Sub frmMain_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
      Try
         If e.Button = Windows.Forms.MouseButtons.Left Then
            m_blnDrag = False
         End If
      Catch
      End Try
   End Sub
#End Region

End Class
End Namespace
