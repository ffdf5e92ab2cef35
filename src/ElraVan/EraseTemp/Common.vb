' Enables visual styles, then runs and disposes an Application. Any exception that escapes is
' logged and shown in a message box.
Namespace ElraVan.EraseTemp
Module Common

  Sub Main()
    Try
      System.Windows.Forms.Application.EnableVisualStyles()
      Dim app As New Application
      app.Main()
      app.Dispose()
    Catch ex As Exception
      LogError.ReportError("Common", System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, "", False)
      MsgBox("Common.Main: " & ex.Message)
    End Try
  End Sub

End Module
End Namespace
