' Output interface for appending text lines, optionally colored, and for setting a status-bar
' message.
Namespace ElraVan.EraseTemp
Public Interface IDisplayInformation

  Sub AddText(ByVal pText As String)
  Sub AddText(ByVal pText As String, _
              ByVal pColor As Color)
  Sub UpdateStatusBar(ByVal pText As String)

End Interface
End Namespace
