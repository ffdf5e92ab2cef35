Namespace ElraVan.Common
''' <summary>
''' The arguments of the process's own command line, in the order they were given. A switch is
''' /Name, /Name:value or /Name=value; double quotes around the value are not part of it. A word
''' without a leading / has no name and the word as its value.
''' </summary>
Friend Class ArgumentHandler
    Implements IEnumerable(Of Argument)

    Private ReadOnly mArguments As New List(Of Argument)

    Public Sub New()
        For Each lText As String In Environment.GetCommandLineArgs().Skip(1)
            If lText.StartsWith("/") Then
                Dim lSeparator As Integer = lText.IndexOfAny({":"c, "="c})
                If lSeparator < 0 Then
                    Add(lText.Substring(1), String.Empty)
                Else
                    Add(lText.Substring(1, lSeparator - 1), lText.Substring(lSeparator + 1).Trim(""""c))
                End If
            Else
                Add(String.Empty, lText)
            End If
        Next
    End Sub

    Public Sub Add(ByVal pArgumentName As String, ByVal pArgumentValue As String)
        mArguments.Add(New Argument(pArgumentName, pArgumentValue))
    End Sub

    Public Function Contains(ByVal pArgumentName As String) As Boolean
        Return GetArgument(pArgumentName) IsNot Nothing
    End Function

    ''' <summary>
    ''' The first argument with this name, or Nothing.
    ''' </summary>
    Public Function GetArgument(ByVal pArgumentName As String) As Argument
        Return mArguments.Find(Function(a) a.ArgumentName = UCase$(pArgumentName))
    End Function

    Public Function GetArgumentValue(ByVal pArgumentName As String) As String
        Return GetArgument(pArgumentName)?.ArgumentValue
    End Function

    Public Function GetEnumerator() As IEnumerator(Of Argument) Implements IEnumerable(Of Argument).GetEnumerator
        Return mArguments.GetEnumerator()
    End Function

    Private Function GetUntypedEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function
End Class
End Namespace
