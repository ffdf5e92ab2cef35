Imports System.IO

Namespace ElraVan.Common
''' <summary>
''' Writes one line per entry to a log file. With pLogDate each line starts with the date and time
''' it was written. Entries are buffered unless pAutoFlush is set; Dispose writes them out and
''' closes the file.
''' </summary>
Friend Class Logger
    Implements IDisposable

    Private ReadOnly mWriter As StreamWriter
    Private ReadOnly mLogDate As Boolean

    Public Sub New(ByVal pFileName As String, ByVal pLogDate As Boolean, ByVal pAppend As Boolean, ByVal pAutoFlush As Boolean)
        mWriter = New StreamWriter(pFileName, pAppend) With {.AutoFlush = pAutoFlush}
        mLogDate = pLogDate
    End Sub

    ''' <summary>
    ''' Entries may come from a worker thread while the window disposes the logger.
    ''' </summary>
    Public Sub AddEntry(ByVal pText As String)
        SyncLock mWriter
            If mLogDate Then
                mWriter.WriteLine($"{Now:yyyy-MM-dd HH:mm:ss} {pText}")
            Else
                mWriter.WriteLine(pText)
            End If
        End SyncLock
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SyncLock mWriter
            mWriter.Dispose()
        End SyncLock
    End Sub
End Class
End Namespace
