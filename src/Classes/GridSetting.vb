Imports System.Data
Imports Telerik.Web.UI

Namespace Passwordstate

    ' A grid's layout, kept for each user, grid and screen resolution: "0" shows all records, a number is the page size.
    Public Class GridSetting

        ''' <summary>
        ''' Deletes any row for this user, grid and resolution before inserting, so that only one
        ''' row is kept per key and LoadGridSettings reads the latest value.
        ''' </summary>
        Public Shared Sub SaveGridSettings(ByVal GridName As String, ByVal ScreenResolution As String, ByVal Grid As RadGrid, ByVal Value As String)
            Common.QueryDatabase("DELETE FROM GridSettings WHERE UserID = @UserID AND GridName = @GridName AND ScreenResolution = @ScreenResolution",
                SettingKeys(GridName, ScreenResolution))
            ' The value is appended as a fourth name, value pair after the three key pairs.
            Common.QueryDatabase("INSERT INTO GridSettings (UserID, GridName, ScreenResolution, GridValue) VALUES (@UserID, @GridName, @ScreenResolution, @GridValue)",
                SettingKeys(GridName, ScreenResolution).Concat({"@GridValue", Value}).ToArray())
        End Sub

        ' With nothing kept, the grid keeps its own settings.
        Public Shared Sub LoadGridSettings(ByVal GridName As String, ByVal ScreenResolution As String, ByVal Grid As RadGrid)
            Dim Settings As DataTable = Common.QueryDatabase("SELECT GridValue FROM GridSettings WHERE UserID = @UserID AND GridName = @GridName AND ScreenResolution = @ScreenResolution",
                SettingKeys(GridName, ScreenResolution))
            If Settings.Rows.Count = 0 Then Return

            Dim Value As String = Settings.Rows(0)("GridValue")
            If Value = "0" Then
                Grid.AllowPaging = False
            Else
                Grid.AllowPaging = True
                ' The text converts implicitly to an Integer, so "25" gives pages of 25 rows; text
                ' that is not a number throws InvalidCastException.
                Grid.PageSize = Value
            End If
        End Sub

        Private Shared Function SettingKeys(ByVal GridName As String, ByVal ScreenResolution As String) As Object()
            ' These are name, value pairs in the order Common.QueryDatabase reads them; the
            ' session's UserID in the key keeps each user's settings separate.
            Return {"@UserID", HttpContext.Current.Session("UserID"), "@GridName", GridName, "@ScreenResolution", ScreenResolution}
        End Function

    End Class

End Namespace
