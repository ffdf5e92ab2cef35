Namespace ElraVan.EraseTemp.DisplayInformation

    ''' <summary>
    ''' Creating interface for displaying information after OK button is clicked
    ''' </summary>
    Public Interface IDisplayInformation

        Sub AddText(pText As String)

        ''' <summary>
        ''' Same as AddText, but shows the text in pColor.
        ''' </summary>
        Sub AddText(pText As String, pColor As Color)

        Sub UpdateStatusBar(pText As String)

    End Interface

End Namespace
