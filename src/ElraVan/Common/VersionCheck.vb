Imports System.Configuration
Imports System.Net
Imports System.Reflection

Namespace ElraVan.Common
''' <summary>
''' The first-run question and the update checks. What it remembers is kept in the registry under
''' the current user; the newest version is read from the address in the VersionCheckUrl setting.
''' </summary>
Friend Class VersionCheck
    Private Const cKey As String = "HKEY_CURRENT_USER\Software\ElraVan\EraseTemp"

    Public Event ShowInfo(pText As String)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' On the first run for this user, a non-empty pMessage is asked Yes/No and No ends the
    ''' program. The run is remembered once it goes on.
    ''' </summary>
    Public Sub New(ByVal pMessage As String)
        FirstRun = RegUtilities.GetKeyValue(cKey, "FirstRun", String.Empty) = String.Empty
        If FirstRun Then
            If pMessage <> "" AndAlso MsgBox(pMessage, vbQuestion + vbYesNo) = vbNo Then
                End
            End If
            RegUtilities.SetKeyValue(cKey, "FirstRun", Now.ToString("s"))
        End If
    End Sub

    Public ReadOnly Property FirstRun As Boolean

    Public Function GetMonthlyVersionCheck(ByVal pDefault As Boolean) As Boolean
        Return CBool(RegUtilities.GetKeyValue(cKey, "MonthlyVersionCheck", pDefault.ToString()))
    End Function

    Public Sub SetMonthlyVersionCheck(ByVal pValue As Boolean)
        RegUtilities.SetKeyValue(cKey, "MonthlyVersionCheck", pValue.ToString())
    End Sub

    ''' <summary>
    ''' When the monthly check is on and no check was made in the last month, checks and tells the
    ''' result through ShowInfo.
    ''' </summary>
    Public Sub ScheduleCheckNewVersion()
        If Not GetMonthlyVersionCheck(False) Then Return

        Dim lLastCheck As Date
        If Date.TryParse(RegUtilities.GetKeyValue(cKey, "LastVersionCheck", String.Empty), lLastCheck) AndAlso lLastCheck > Now.AddMonths(-1) Then
            Return
        End If
        RegUtilities.SetKeyValue(cKey, "LastVersionCheck", Now.ToString("s"))
        RaiseEvent ShowInfo(GetVersionInformation())
    End Sub

    Public Sub CheckNewVersion()
        MsgBox(GetVersionInformation())
    End Sub

    Private Function GetVersionInformation() As String
        Try
            Dim lNewest As Version
            Using lClient As New WebClient
                lNewest = New Version(lClient.DownloadString(ConfigurationManager.AppSettings("VersionCheckUrl")).Trim())
            End Using

            Dim lOwn As Version = Assembly.GetExecutingAssembly().GetName().Version
            If lNewest > lOwn Then
                Return $"A newer version of {Application.ProductName} is available: V{lNewest} (this is V{lOwn})"
            End If
            Return $"You have the newest version of {Application.ProductName} (V{lOwn})"
        Catch ex As Exception
            Return $"Unable to reach the update server: {ex.Message}"
        End Try
    End Function
End Class
End Namespace
