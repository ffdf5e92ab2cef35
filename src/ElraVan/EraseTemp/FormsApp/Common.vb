' Entry point: turns on visual styles, runs Application.Main until its window closes, then
' disposes it; any exception is logged and shown in a message box.
Imports ElraVan.EraseTemp.Logging
Namespace ElraVan.EraseTemp.FormsApp
Friend Module Common
    <STAThread>
    Public Sub Main()
        Try
            System.Windows.Forms.Application.EnableVisualStyles()

            Dim app As New EraseTemp.FormsApp.Application
            app.Main()
            app.Dispose()
        Catch ex As Exception
            LogError.ReportError("Common", Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, "", False)
            MsgBox("Common.Main: " & ex.Message)
        End Try
    End Sub
End Module
End Namespace
