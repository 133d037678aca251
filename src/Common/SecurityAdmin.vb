Namespace Passwordstate
    Public Module SecurityAdmin
        ''' <summary>Whether the signed-in user holds that security administrator role.</summary>
        Public Function QueryIfSecurityAdminRole(roleName As String) As Boolean
            ' Counts the matching rows for the session's UserID, so one matching row or several
            ' give True and none gives False.
            Return CInt(Database.Scalar("SELECT COUNT(*) FROM SecurityAdminRoles WHERE UserID = @userID AND RoleName = @roleName",
                                        "@userID", HttpContext.Current.Session("UserID"), "@roleName", roleName)) > 0
        End Function
    End Module
End Namespace
