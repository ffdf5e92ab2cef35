Namespace ElraVan.Common
''' <summary>
''' The help box: lists the lines given to AddText, in order and with their tabs, until the user
''' closes it.
''' </summary>
Friend Class frmAbout
    Inherits Form

    Private ReadOnly tboText As New TextBox With {.Multiline = True, .ReadOnly = True, .WordWrap = False,
                                                   .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill}
    Private ReadOnly cmdOK As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}

    Public Sub New(ByVal pOwner As Form)
        Owner = pOwner
        Text = $"About {Application.ProductName} V{Application.ProductVersion}"
        Icon = pOwner.Icon
        ClientSize = New Size(640, 480)
        StartPosition = FormStartPosition.CenterScreen
        Controls.Add(tboText)
        Controls.Add(cmdOK)
        AcceptButton = cmdOK
        CancelButton = cmdOK
    End Sub

    Public Sub AddText(ByVal pText As String)
        If tboText.TextLength > 0 Then tboText.AppendText(vbCrLf)
        tboText.AppendText(pText)
    End Sub
End Class
End Namespace
