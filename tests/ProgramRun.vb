Imports System.IO
Imports Xunit

' The program's runs share one display, and some tests click its windows: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the built program as its users do, with its Windows folder, temp folder, home folder (and
''' so its registry) and event log pointed into a scratch folder of the test's own.
''' </summary>
Friend Class ProgramRun
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "EraseTempTests", Guid.NewGuid().ToString("N"))
    Public TempDir As String = Path.Combine(Folder, "tmp", "TEMP")

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(Folder, "win", "TEMP"))
        Directory.CreateDirectory(TempDir)
        Directory.CreateDirectory(Path.Combine(Folder, "home"))
    End Sub

    ''' <summary>
    ''' The full path of a name in the scratch folder.
    ''' </summary>
    Public Function Item(ByVal pName As String) As String
        Return Path.Combine(Folder, pName)
    End Function

    ''' <summary>
    ''' Makes a file last written and accessed pDaysOld days ago, and its folder.
    ''' </summary>
    Public Function MakeFile(ByVal pName As String, ByVal pDaysOld As Integer) As String
        Dim lFile As String = Item(pName)
        Directory.CreateDirectory(Path.GetDirectoryName(lFile))
        File.WriteAllText(lFile, pName)
        File.SetLastWriteTime(lFile, Now.AddDays(-pDaysOld))
        File.SetLastAccessTime(lFile, Now.AddDays(-pDaysOld))
        Return lFile
    End Function

    Public Function Start(ByVal pCommandLine As String, Optional ByVal pWindowsDir As Boolean = True) As Process
        Dim lInfo As New ProcessStartInfo("mono", $"""{Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "EraseTemp.exe")}"" {pCommandLine}") With {.UseShellExecute = False}
        If pWindowsDir Then lInfo.EnvironmentVariables("windir") = Item("win") Else lInfo.EnvironmentVariables.Remove("windir")
        lInfo.EnvironmentVariables("TMPDIR") = TempDir
        lInfo.EnvironmentVariables("HOME") = Item("home")
        lInfo.EnvironmentVariables("MONO_EVENTLOG_TYPE") = "local:" & Item("events")
        lInfo.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(lInfo)
    End Function

    ''' <summary>
    ''' Runs the program to its end, closing by itself, and returns its exit code.
    ''' </summary>
    Public Function Run(ByVal pCommandLine As String, Optional ByVal pWindowsDir As Boolean = True) As Integer
        Using lProcess As Process = Start("/NoDisclaimer /NoUpdateCheck /DelayClose:0 " & pCommandLine, pWindowsDir)
            Return WaitForExit(lProcess)
        End Using
    End Function

    Public Shared Function WaitForExit(ByVal pProcess As Process) As Integer
        If Not pProcess.WaitForExit(60000) Then
            pProcess.Kill()
            Throw New TimeoutException("The program did not end")
        End If
        Return pProcess.ExitCode
    End Function

    ''' <summary>
    ''' The texts of the event-log entries written so far, in order.
    ''' </summary>
    Public Function Events() As String()
        Dim lFolder As String = Item("events/Application")
        If Not Directory.Exists(lFolder) Then Return {}
        Return Directory.GetFiles(lFolder, "*.log").
            OrderBy(Function(f) CInt(Path.GetFileNameWithoutExtension(f))).
            Select(Function(f) String.Join(vbLf, File.ReadAllLines(f).Skip(6)).TrimEnd(ChrW(0))).ToArray()
    End Function

    ''' <summary>
    ''' Clicks the program's window or control whose title is pTitle, once it is shown.
    ''' </summary>
    Public Shared Sub Click(ByVal pTitle As String)
        Dim lWindow As String = Xdotool($"search --sync --onlyvisible --name ""^{pTitle}$""").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Last()
        Xdotool($"mousemove --window {lWindow} 4 4 click 1")
    End Sub

    Private Shared Function Xdotool(ByVal pArguments As String) As String
        Using lProcess As Process = Process.Start(New ProcessStartInfo("timeout", "30 xdotool " & pArguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim lOutput As String = lProcess.StandardOutput.ReadToEnd()
            lProcess.WaitForExit()
            If lProcess.ExitCode <> 0 Then Throw New InvalidOperationException($"xdotool {pArguments} failed")
            Return lOutput
        End Using
    End Function
End Class
