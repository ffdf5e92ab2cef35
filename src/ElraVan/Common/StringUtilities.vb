Imports System.IO

Namespace ElraVan.Common
Friend NotInheritable Class StringUtilities
    ''' <summary>
    ''' Ends the path with exactly one separator, so two spellings of a folder compare equal.
    ''' </summary>
    Public Shared Function CheckPathEnding(ByVal pPath As String) As String
        Return pPath.TrimEnd("\"c, "/"c) & Path.DirectorySeparatorChar
    End Function

    ''' <summary>
    ''' Removes every trailing repeat of pTrim, e.g. ("a\\\", "\") gives "a".
    ''' </summary>
    Public Shared Function RTrimText(ByVal pText As String, ByVal pTrim As String) As String
        Do While pTrim <> "" AndAlso pText.EndsWith(pTrim, StringComparison.Ordinal)
            pText = pText.Substring(0, pText.Length - pTrim.Length)
        Loop
        Return pText
    End Function

    ''' <summary>
    ''' The last name in a path: what follows the last \ or /.
    ''' </summary>
    Public Shared Function ExtractFilename(ByVal pPath As String) As String
        Return pPath.Substring(pPath.LastIndexOfAny({"\"c, "/"c}) + 1)
    End Function
End Class
End Namespace
