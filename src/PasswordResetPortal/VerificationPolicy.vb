Imports System.Net.Mail
Imports Passwordstate

Namespace PasswordResetPortal
    Public Module VerificationPolicy
        ''' <summary>A row, with its VerificationPolicyID, for each policy applied to the user.</summary>
        Public Function QueryVerificationPolicyForUser(userID As String) As DataTable
            Return Database.Query("SELECT p.VerificationPolicyID, p.PolicyName FROM VerificationPolicyUsers pu " &
                                  "JOIN VerificationPolicies p ON p.VerificationPolicyID = pu.VerificationPolicyID " &
                                  "WHERE pu.UserID = @userID ORDER BY p.VerificationPolicyID", "@userID", userID)
        End Function

        ''' <summary>
        ''' Sends the policy's enrollment email 1, 2 or 3, its [FirstName] filled in, by the SMTP
        ''' server of the site's mailSettings, and notes the time on the user.
        ''' </summary>
        Public Sub SendEnrollmentEmailToUser(verificationPolicyID As String, emailNumber As Integer, userID As String, emailAddress As String, firstName As String)
            Dim policy As DataRow = Database.Query("SELECT * FROM VerificationPolicies WHERE VerificationPolicyID = @policyID", "@policyID", verificationPolicyID).Rows(0)
            Using message As New MailMessage()
                message.To.Add(emailAddress)
                message.Subject = CStr(policy("EnrollmentEmail" & emailNumber & "Subject"))
                message.Body = CStr(policy("EnrollmentEmail" & emailNumber & "Body")).Replace("[FirstName]", firstName)
                Using client As New SmtpClient()
                    client.Send(message)
                End Using
            End Using
            Database.Execute("UPDATE PasswordResetPortalUsers SET LastEnrollmentReminderEmail = NOW() WHERE UserID = @userID", "@userID", userID)
        End Sub
    End Module
End Namespace
