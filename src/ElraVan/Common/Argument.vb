Namespace ElraVan.Common
''' <summary>
''' One command-line argument. The name is kept in upper case, so callers compare it with upper-case
''' switch names whatever case the user typed; the value stays as typed.
''' </summary>
Friend Class Argument
    Public Sub New(ByVal pArgumentName As String, ByVal pArgumentValue As String)
        ArgumentName = UCase$(pArgumentName)
        ArgumentValue = pArgumentValue
    End Sub

    Public ReadOnly Property ArgumentName As String

    Public ReadOnly Property ArgumentValue As String
End Class
End Namespace
