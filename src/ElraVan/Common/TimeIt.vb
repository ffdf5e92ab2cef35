' Measures elapsed time with one Stopwatch held by the instance: StartTiming resets and starts it,
' EndTiming stops it and returns milliseconds, EndAndStartAgain returns a lap and restarts, and
' Time runs an action between a start and a stop. The Diff methods only read the stopwatch, so
' they give a live value while it is still running.
Namespace ElraVan.Common
Friend Class TimeIt
    Private mStopwatch As Stopwatch

    Public Sub New()
        mStopwatch = New Stopwatch
    End Sub

    Public Sub StartTiming()
        mStopwatch.Reset()
        mStopwatch.Start()
    End Sub

    Public Function EndAndStartAgain() As Long
        StopTiming()
        ' Read before StartTiming, whose Reset would make the lap zero.
        EndAndStartAgain = DiffMilliseconds()
        StartTiming()
    End Function

    Public Function EndTiming() As Long
        StopTiming()
        EndTiming = DiffMilliseconds()
    End Function

    Public Sub StopTiming()
        mStopwatch.Stop()
    End Sub

    Public Function Time(ByVal pAction As Action) As Long
        Try
            StartTiming()
            pAction.Invoke()
        Finally
            StopTiming()
        End Try

        Return DiffMilliseconds()
    End Function

    Public Function Diff(ByVal pInterval As DateInterval) As Long
        Select Case pInterval
            ' Convert.ToInt64 rounds: 90 seconds is 1.5 minutes and returns 2. Other intervals
            ' reach the throw.
            Case DateInterval.Second : Return Convert.ToInt64(mStopwatch.Elapsed.TotalSeconds)
            Case DateInterval.Minute : Return Convert.ToInt64(mStopwatch.Elapsed.TotalMinutes)
            Case DateInterval.Hour : Return Convert.ToInt64(mStopwatch.Elapsed.TotalHours)
            Case DateInterval.Day : Return Convert.ToInt64(mStopwatch.Elapsed.TotalDays)
        End Select

        Throw New NotSupportedException
    End Function

    Public Function DiffMilliseconds() As Long
        Return mStopwatch.ElapsedMilliseconds
    End Function

    Public Function DiffSeconds() As Long
        Return Convert.ToInt64(mStopwatch.Elapsed.TotalSeconds)
    End Function
End Class
End Namespace
