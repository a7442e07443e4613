Imports System.Configuration
Imports System.Data
Imports System.Data.SqlClient

Namespace Passwordstate

    Public Class Common

        ' A request with no signed-in user goes to the sign-in page, which brings the user back to Path.
        Public Shared Sub QuerySessionStatus(ByVal Path As String)
            If HttpContext.Current.Session("UserID") & "" = "" Then
                HttpContext.Current.Response.Redirect("/signin.aspx?ReturnUrl=" & HttpUtility.UrlEncode(Path), True)
            End If
        End Sub

        ' The theme's CSS: the BaseColor class in the base colour kept in the database's settings.
        Public Shared Function ReturnCSSStyling() As String
            Dim BaseColor As String = QueryDatabase("SELECT BaseColor FROM SystemSettings").Rows(0)("BaseColor")
            Return "<style type=""text/css"">.BaseColor { background-color: " & BaseColor & "; color: #ffffff; }</style>"
        End Function

        ' Runs SQL on the database that SqlDataSource2 names; Parameters holds each parameter's name, then its value.
        Friend Shared Function QueryDatabase(ByVal SQL As String, ByVal ParamArray Parameters() As Object) As DataTable
            Dim Results As New DataTable()
            Using Connection As New SqlConnection(ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString),
                  Adapter As New SqlDataAdapter(SQL, Connection)
                For i As Integer = 0 To Parameters.Length - 1 Step 2
                    Adapter.SelectCommand.Parameters.AddWithValue(Parameters(i), If(Parameters(i + 1), DBNull.Value))
                Next
                Adapter.Fill(Results)
            End Using
            Return Results
        End Function

    End Class

End Namespace
