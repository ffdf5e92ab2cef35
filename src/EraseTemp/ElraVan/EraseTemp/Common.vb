' Entry point: enables visual styles before any form is created, runs Application.Main, then
' disposes it; an exception escaping either is logged with its Err number and description and
' shown in a message box.
Option Explicit On
Option Strict On

Namespace EraseTemp.ElraVan.EraseTemp
Friend Module Common

    '  Main: Der Staatschef!
    Public Sub Main()

        Try

            System.Windows.Forms.Application.EnableVisualStyles()
            Dim App As New Application
            App.Main()
            App.Dispose()

        Catch ex As Exception

            LogError.Write("Common", System.Reflection.MethodInfo.GetCurrentMethod().Name(), Err.Number, Err.Description, "", False)
            MsgBox("Common.Main: " & Err.Number & ": " & Err.Description)
        End Try

    End Sub

End Module
End Namespace
