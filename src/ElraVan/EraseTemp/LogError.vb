' Writes error reports to the Windows Application event log under the EraseTemp source.
' ReportError builds a "class.method: message" string, adds optional detail on a new line, passes
' it to WriteToEventLog, and can also show it in a message box. WriteToEventLog first calls
' CreateEventSource, which registers the source if it is absent. Failures return False instead of
' throwing.
Namespace ElraVan.EraseTemp
Friend MustInherit Class LogError

  '/*****************************************************************************************************
  '/* VARIABLES
  '/*****************************************************************************************************

#Region "Variables"

  Friend Const cEventLogSource As String = "EraseTemp"
  Friend Const cEventLogName As String = "Application"

#End Region

  '/*****************************************************************************************************
  '/* METHODS
  '/*****************************************************************************************************

  Friend Shared Sub ReportError(ByVal pClass As String, _
             ByVal pMethod As String, _
             ByVal pErrorMessage As String, _
             Optional ByVal pInformation As String = "", _
             Optional ByVal pOutputMessage As Boolean = False)

    ' Any exception, including one from the message box, is swallowed, so reporting an error never
    ' throws to the caller.
    Try
      Dim lText As String = ""

      lText = String.Format("{0}.{1}: {2}", _
                  pClass, pMethod, pErrorMessage)

      If pInformation <> "" Then
        lText = lText & vbCrLf & pInformation
      End If

      WriteToEventLog(lText, EventLogEntryType.Error)

      If pOutputMessage = True Then
        MsgBox(lText)
      End If
    Catch ex As Exception

    End Try
  End Sub

  Friend Shared Function WriteToEventLog(ByVal pText As String, _
                      Optional ByVal pEventLogType As EventLogEntryType = EventLogEntryType.Error) As Boolean

    Try
      ' A registered source is needed before writing; if registration fails, nothing is written
      ' and False is returned.
      If CreateEventSource() Then
        EventLog.WriteEntry(cEventLogSource, pText, pEventLogType)
      Else
        Return False
      End If

      Return True
    Catch
      Return False
    End Try
  End Function

  Friend Shared Function CreateEventSource() As Boolean

    Try
      ' Any exception from checking or creating the source makes this return False rather than
      ' propagate.
      If Not (EventLog.SourceExists(cEventLogSource)) Then
        EventLog.CreateEventSource(cEventLogSource, cEventLogName)
      End If
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function
End Class

End Namespace
