Namespace ElraVan.Common
Friend NotInheritable Class SysUtilities
    ''' <summary>
    ''' Centres the form in the working area of the screen it is on.
    ''' </summary>
    Public Shared Sub CenterForm(ByVal pForm As Form)
        Dim lArea As Rectangle = Screen.FromControl(pForm).WorkingArea
        pForm.Location = New Point(lArea.Left + (lArea.Width - pForm.Width) \ 2, lArea.Top + (lArea.Height - pForm.Height) \ 2)
    End Sub
End Class
End Namespace
