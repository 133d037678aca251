Imports Passwordstate

Namespace PasswordResetPortal
    Public Module User
        ''' <summary>
        ''' The portal's users: all of them for userID "", else that one; search keeps those whose
        ''' UserID, names or email address hold the text, whatever its case; accountStatus "1"
        ''' keeps the enrolled, "2" the not enrolled, "0" all.
        ''' </summary>
        Public Function QueryUsers(userID As String, search As String, accountStatus As String) As DataTable
            Return Database.Query(
                "SELECT u.UserID, u.FirstName, u.Surname, u.EmailAddress, u.Enrolled, u.EnrollmentExpired, u.LastEnrollmentReminderEmail, u.LastLogin, u.LogonCount, " &
                "(SELECT GROUP_CONCAT(p.PolicyName ORDER BY p.PolicyName SEPARATOR ', ') FROM VerificationPolicyUsers pu " &
                "JOIN VerificationPolicies p ON p.VerificationPolicyID = pu.VerificationPolicyID WHERE pu.UserID = u.UserID) AS VerificationPolicyName, u.SID " &
                "FROM PasswordResetPortalUsers u " &
                "WHERE (@userID = '' OR u.UserID = @userID) " &
                "AND (@search = '' OR LOCATE(LOWER(@search), LOWER(CONCAT_WS(CHAR(1), u.UserID, u.FirstName, u.Surname, u.EmailAddress))) > 0) " &
                "AND (@status = '0' OR (@status = '1' AND u.Enrolled) OR (@status = '2' AND NOT u.Enrolled)) " &
                "ORDER BY u.UserID",
                "@userID", If(userID, ""), "@search", If(search, ""), "@status", If(accountStatus, "0"))
        End Function

        ''' <summary>Removes the user and its policy links, and records the deletion.</summary>
        Public Sub DeleteUserAccount(userID As String, firstName As String, surname As String)
            Database.Execute("DELETE FROM VerificationPolicyUsers WHERE UserID = @userID", "@userID", userID)
            Database.Execute("DELETE FROM PasswordResetPortalUsers WHERE UserID = @userID", "@userID", userID)
            Common.AddDebugInfoData("User Account Deleted", "The user account " & userID & " (" & firstName & " " & surname & ") was deleted by " &
                                    CStr(HttpContext.Current.Session("UserID")) & ".", "Information")
        End Sub
    End Module
End Namespace
