Imports System.IO
Imports System.Text.RegularExpressions

Namespace ElraVan.Common
Friend Class FileUtilities
    ''' <summary>
    ''' Set by DeleteFile when a delete failed; Nothing when the file was deleted or declined.
    ''' </summary>
    Public Property LastError As Exception
    Public Property LastErrorDescription As String = String.Empty
    ''' <summary>
    ''' Why DeleteFile declined a file.
    ''' </summary>
    Public Property Information As String = String.Empty

    ''' <summary>
    ''' The Windows folder, from the windir variable that Windows always sets. Throws when it is
    ''' not set.
    ''' </summary>
    Public Function GetWindowsDir() As String
        Dim lWindowsDir As String = Environment.GetEnvironmentVariable("windir")
        If String.IsNullOrEmpty(lWindowsDir) Then
            Throw New DirectoryNotFoundException("The windir environment variable is not set")
        End If
        Return lWindowsDir
    End Function

    ''' <summary>
    ''' The user's temp folder without its trailing separator, so its last name can be checked.
    ''' </summary>
    Public Shared Function GetTempDir() As String
        Return Path.GetTempPath().TrimEnd(Path.DirectorySeparatorChar)
    End Function

    Public Shared Function GetWindowsSystemDir() As String
        Return Environment.SystemDirectory
    End Function

    ''' <summary>
    ''' Deletes the file unless a rule keeps it: its name does not match pFileMask, matches
    ''' pFileKeepMask, it was written or (unless pIgnoreLastAccessed) accessed within the last
    ''' pDaysToKeep days, or it is read-only while pKeepReadOnly is set. Then it returns False with
    ''' Information saying why. In test mode nothing is touched and True means it would be deleted.
    ''' A failed delete returns False with LastError set.
    ''' </summary>
    Public Function DeleteFile(ByVal pFilePath As String, ByVal pFileMask As String, ByVal pFileKeepMask As String,
                               ByVal pDaysToKeep As Integer, ByVal pIgnoreLastAccessed As Boolean, ByVal pTestMode As Boolean,
                               ByVal pKeepReadOnly As Boolean) As Boolean
        LastError = Nothing
        LastErrorDescription = String.Empty
        Information = String.Empty

        Try
            Dim lFile As New FileInfo(pFilePath)
            If pFileMask <> "" AndAlso Not Regex.IsMatch(lFile.Name, pFileMask) Then
                Information = "does not match RegEx"
                Return False
            End If
            If pFileKeepMask <> "" AndAlso Regex.IsMatch(lFile.Name, pFileKeepMask) Then
                Information = "matches KeepRegEx"
                Return False
            End If

            Dim lOldest As Date = Now.AddDays(-pDaysToKeep)
            If lFile.LastWriteTime > lOldest Then
                Information = "modified " & lFile.LastWriteTime.ToString()
                Return False
            End If
            If Not pIgnoreLastAccessed AndAlso lFile.LastAccessTime > lOldest Then
                Information = "accessed " & lFile.LastAccessTime.ToString()
                Return False
            End If

            If lFile.IsReadOnly Then
                If pKeepReadOnly Then
                    Information = "read only"
                    Return False
                End If
                If Not pTestMode Then lFile.IsReadOnly = False
            End If

            If Not pTestMode Then lFile.Delete()
            Return True
        Catch ex As Exception
            LastError = ex
            LastErrorDescription = ex.Message
            Return False
        End Try
    End Function
End Class
End Namespace
