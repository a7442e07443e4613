Namespace Passwordstate

    Public Class SecurityAdmin

        ' True when the signed-in user holds the named security-admin role.
        Public Shared Function QueryIfSecurityAdminRole(ByVal Role As String) As Boolean
            Return Common.QueryDatabase("SELECT UserID FROM SecurityAdminRoles WHERE UserID = @UserID AND Role = @Role",
                "@UserID", HttpContext.Current.Session("UserID"), "@Role", Role).Rows.Count > 0
        End Function

    End Class

End Namespace
