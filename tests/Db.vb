Imports System.IO
Imports MySqlConnector

''' <summary>The test's own rows in the page's database, and the SMTP receiver's maildir.</summary>
Public Module Db
    Public Function Scalar(sql As String, ParamArray parameters As Object()) As Object
        Using connection As New MySqlConnection(Environment.GetEnvironmentVariable("PORTAL_DB")), command As New MySqlCommand(sql, connection)
            For i As Integer = 0 To parameters.Length - 1
                command.Parameters.AddWithValue("@p" & i, parameters(i))
            Next
            connection.Open()
            Return command.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Empties every table but Licenses, which no test writes, and the maildir.</summary>
    Public Sub Reset()
        ' SecurityAdminRoles is cleared along with the other tables and then given its one row
        ' again below.
        For Each table As String In {"SecurityAdminRoles", "GridSettings", "DebugInfo", "PasswordResetPortalUsers", "VerificationPolicies", "VerificationPolicyUsers"}
            Scalar("DELETE FROM " & table)
        Next
        For Each file As String In Mails()
            IO.File.Delete(file)
        Next
        ' After this, the user "admin" is the only one holding the role, which the page tests rely
        ' on when "admin" gets in and "someone" is sent to the error page.
        Scalar("INSERT INTO SecurityAdminRoles VALUES ('admin', 'PR User Account Management')")
    End Sub

    Public Sub AddUser(userID As String, firstName As String, surname As String, Optional email As String = "", Optional enrolled As Boolean = False)
        ' Every user gets the same fixed SID.
        Scalar("INSERT INTO PasswordResetPortalUsers (UserID, FirstName, Surname, EmailAddress, Enrolled, SID) VALUES (@p0, @p1, @p2, @p3, @p4, 'S-1-5-21')",
               userID, firstName, surname, email, enrolled)
    End Sub

    Public Function AddPolicy(ParamArray userIDs As String()) As Integer
        Scalar("INSERT INTO VerificationPolicies (PolicyName, EnrollmentEmail1Subject, EnrollmentEmail1Body, EnrollmentEmail2Body, EnrollmentEmail3Subject, EnrollmentEmail3Body) " &
               "VALUES ('Staff', 'Please enrol', 'Hello [FirstName], please enrol.', '', 'Last reminder', 'Dear [FirstName], this is the last reminder.')")
        ' The largest VerificationPolicyID is taken as the row just inserted, and each given user
        ' is linked to it.
        Dim id As Integer = CInt(Scalar("SELECT MAX(VerificationPolicyID) FROM VerificationPolicies"))
        For Each userID As String In userIDs
            Scalar("INSERT INTO VerificationPolicyUsers VALUES (@p0, @p1)", id, userID)
        Next
        Return id
    End Function

    Public Function Mails() As String()
        ' Mail is read from the maildir's "new" subfolder. A missing folder gives an empty array,
        ' so Reset also works before any mail has arrived.
        Dim folder As String = Path.Combine(Environment.GetEnvironmentVariable("PORTAL_MAILDIR"), "new")
        Return If(Directory.Exists(folder), Directory.GetFiles(folder), New String() {})
    End Function
End Module
