Namespace ElraVan.EraseTemp.Logging
    Public MustInherit Class LogError
        'add values to windows event log
        Friend Const cEventLogSource As String = "EraseTemp"
        Friend Const cEventLogName As String = "Application"

        ''' <summary>
        ''' Short and fast way of calling this module and logging an error.
        ''' </summary>
        Friend Shared Sub ReportError(pClass As String, pMethod As String, pErrorMessage As String, Optional pInformation As String = "", Optional pOutputMessage As Boolean = False)
            ' Any failure while reporting is swallowed, so logging never throws into the caller.
            Try
                ' For example "MainForm.Clean: Access denied"; pInformation, when given, goes on
                ' the next line.
                Dim lText As String = $"{pClass}.{pMethod}: {pErrorMessage}"
                If pInformation <> "" Then
                    lText &= vbNewLine & pInformation
                End If

                WriteToEventLog(lText, EventLogEntryType.Error)

                ' Shown even when the event log write failed, since WriteToEventLog returns False
                ' instead of throwing.
                If pOutputMessage = True Then
                    MsgBox(lText)
                End If
            Catch ex As Exception

            End Try
        End Sub



        ''' <summary>
        ''' Write to event log
        ''' </summary>
        ''' <param name="pText">Text to be added/updated in event log</param>
        ''' <param name="pEventLogType">Type of addition (warning, information, error)</param>
        ''' <returns>Boolean value if event has been written or not</returns>
        Friend Shared Function WriteToEventLog(pText As String, Optional pEventLogType As EventLogEntryType = EventLogEntryType.Error) As Boolean
            ' Returns False rather than throwing when the source is unavailable or the write
            ' fails.
            Try
                If CreateEventSource() = True Then
                    System.Diagnostics.EventLog.WriteEntry(cEventLogSource, pText, pEventLogType)
                Else
                    Return False
                End If

                Return True
            Catch
                Return False
            End Try
        End Function


        ''' <summary>
        ''' Create event source
        ''' </summary>
        ''' <returns>Boolean if created/exists or not</returns>
        Friend Shared Function CreateEventSource() As Boolean
            Try
                ' Checking or creating a source can throw without administrative rights; that case
                ' returns False.
                If System.Diagnostics.EventLog.SourceExists(cEventLogSource) = False Then
                    System.Diagnostics.EventLog.CreateEventSource(cEventLogSource, cEventLogName)
                End If

                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class
End Namespace
