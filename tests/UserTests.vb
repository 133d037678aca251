Imports System.IO
Imports System.Net

''' <summary>The page's jobs on users, enrollment emails and licences, through the page as served.</summary>
Public Class UserTests
    <Fact>
    Public Sub SearchNarrowsByTextAndAccountStatus()
        Db.Reset()
        Db.AddUser("ann", "Ann", "Lee", "ann@example.com", True)
        Db.AddUser("anna", "Anna", "Stone")
        Db.AddUser("bob", "Bob", "Smith", "bob@ANNEX.org")
        Db.AddUser("carl", "Carl", "Young")
        Db.AddUser("dora", "Dora", "Łukasiewicz")

        ' Each call returns the same client, so later postbacks build on the page the previous one
        ' returned.
        Dim client As PortalClient = PortalClient.SignedIn("admin").Open()
        ' Matches "Łukasiewicz" from lowercase "łukas", so the search ignores case beyond ASCII
        ' too.
        Assert.Equal({"dora"}, client.PostBack("SearchButton", "", "UserSearch", "łukas").UserIDs())
        ' bob is listed only because his email holds "ANNEX", so the search covers email as well
        ' as names.
        Assert.Equal({"ann", "anna", "bob"}, client.PostBack("SearchButton", "", "UserSearch", "ANN").UserIDs())
        Assert.Equal({"anna", "bob"}, client.PostBack("SearchButton", "", "UserSearch", "ann", "AccountStatusFilter", "2").UserIDs())
        ' UserSearch is not passed, so the value the last page put in the search input is posted
        ' with the new filter.
        Assert.Equal({"ann"}, client.PostBack("SearchButton", "", "AccountStatusFilter", "1").UserIDs())

        ' Enter in the search box calls performSearch, which posts back as the Search link does.
        Assert.Contains("onkeydown=""if (event.keyCode == 13) { performSearch(); return false; }""", client.Html)
        ' Reads the event target that performSearch posts from the page's script, rather than
        ' assuming the Search link's id.
        Dim target As String = Text.RegularExpressions.Regex.Match(client.Html, "function performSearch\(\) \{\s*__doPostBack\('([^']*)'").Groups(1).Value
        Assert.Equal({"carl"}, client.PostBack(target, "", "UserSearch", "you", "AccountStatusFilter", "0").UserIDs())
    End Sub

    <Fact>
    Public Sub RowMenuDeleteRemovesThatUserOnly()
        Db.Reset()
        Db.AddUser("ann", "Ann", "Lee", "ann@example.com")
        Db.AddUser("bob", "Bob", "Smith")
        Db.AddPolicy("ann", "bob")

        Dim client As PortalClient = PortalClient.SignedIn("admin").Open().ClickMenu("ann", "Delete")
        Assert.Equal({"bob"}, client.UserIDs())
        Assert.Equal(1L, Db.Scalar("SELECT COUNT(*) FROM VerificationPolicyUsers"))
        ' Checks that a message naming the deleted user with the full name was recorded.
        Assert.Equal(1L, Db.Scalar("SELECT COUNT(*) FROM DebugInfo WHERE Message LIKE '%ann (Ann Lee)%'"))

        ' Once the session has ended, the page's postbacks go to sign-in and change nothing.
        Dim ended As PortalClient = New PortalClient() With {.Html = client.Html}.ClickMenu("bob", "Delete")
        ' The ReturnUrl carries the page path lowercase and percent-encoded.
        Assert.Equal("/signin.aspx?ReturnUrl=%2fadmin%2fpasswordresetportal%2fusers%2fdefault.aspx", ended.Location)
        ' One user left means bob's delete did nothing.
        Assert.Equal(1L, Db.Scalar("SELECT COUNT(*) FROM PasswordResetPortalUsers"))
    End Sub

    <Fact>
    Public Sub EnrollmentEmailsGoByThePolicyOfTheUser()
        Db.Reset()
        Db.AddUser("ann", "Ann", "Lee", "ann@example.com")
        Db.AddUser("carl", "Carl", "Young", "carl@example.com")
        Db.AddUser("bob", "Bob", "Smith")
        Db.AddPolicy("ann")
        Dim client As PortalClient = PortalClient.SignedIn("admin").Open()

        client.ClickMenu("ann", "Send Enrollment Email 1")
        Assert.Contains("displayPopupMessage('Email Notification Successfully Sent');", client.Html)
        ' Single fails unless exactly one mail was written by the first send.
        Dim mail As String = File.ReadAllText(Db.Mails().Single())
        Assert.Contains("Subject: Please enrol", mail)
        Assert.Contains("Hello Ann, please enrol.", mail)
        Assert.Contains("ann@example.com", mail)
        ' The reminder column must be a DateTime, not empty, once the email has gone out.
        Assert.IsType(Of DateTime)(Db.Scalar("SELECT LastEnrollmentReminderEmail FROM PasswordResetPortalUsers WHERE UserID = 'ann'"))

        client.ClickMenu("ann", "Send Enrollment Email 3")
        ' The count of 2 shows the second send added a mail rather than replacing the first.
        Assert.Equal(2, Db.Mails().Length)
        Assert.Contains(Db.Mails().Select(Function(f) File.ReadAllText(f)), Function(m) m.Contains("Subject: Last reminder") AndAlso m.Contains("Dear Ann, this is the last reminder."))

        client.ClickMenu("carl", "Send Enrollment Email 1")
        Assert.Contains("alert('There is no Verification Policy applied for the user, so the email cannot be sent.');", client.Html)
        ' carl has an address but the send is refused, so the mail count stays at 2.
        Assert.Equal(2, Db.Mails().Length)

        Dim noAddress As String = client.Row("bob")
        Assert.Contains("<span title=""User does not have an Email Address associated with their account."" class=""rmDisabled"">", noAddress)
        ' With no address, the item appears as a disabled span and has no postback, so ClickMenu
        ' could not find it.
        Assert.DoesNotContain("""Send Enrollment Email 1"")", noAddress)
    End Sub

    <Fact>
    Public Sub ClickingAUserIDGoesToItsEditPage()
        Db.Reset()
        Db.AddUser("ann", "Ann", "Lee")

        ' The "LinkButton1" marker finds the postback of the user ID link itself.
        Dim client As PortalClient = PortalClient.SignedIn("admin").Open().Click("ann", "LinkButton1")
        ' The redirect is seen rather than followed because the client keeps automatic redirects
        ' off.
        Assert.Equal(HttpStatusCode.Found, client.Status)
        Assert.Equal("/admin/passwordresetportal/users/edit.aspx", client.Location)
    End Sub

    <Fact>
    Public Sub BulkDeleteRemovesTheCheckedUsers()
        Db.Reset()
        Db.AddUser("ann", "Ann", "Lee")
        Db.AddUser("bob", "Bob", "Smith")
        Db.AddUser("carl", "Carl", "Young")
        Dim client As PortalClient = PortalClient.SignedIn("admin").Open()

        ' No box is checked, because unchecked boxes go as Nothing and are left out of the post.
        client.PostBack("BulkActionsCombobox", "", "BulkActionsCombobox", "Delete")
        Assert.Contains("alert(""You have not selected any User Accounts to process."");", client.Html)
        Assert.Equal({"ann", "bob", "carl"}, client.UserIDs())

        ' The checkbox names are read from the current page and posted with "on", as a checked
        ' browser box would be.
        client.PostBack("BulkActionsCombobox", "", "BulkActionsCombobox", "Delete", client.CheckBoxName("ann"), "on", client.CheckBoxName("carl"), "on")
        Assert.Contains("displayPopupMessage(""User Accounts have been successfully deleted."");", client.Html)
        Assert.Equal({"bob"}, client.UserIDs())
    End Sub

    <Fact>
    Public Sub AddFromADStopsWithoutALicence()
        Db.Reset()
        Dim client As PortalClient = PortalClient.SignedIn("admin").Open().PostBack("ImportADButton", "")
        Assert.Equal(HttpStatusCode.OK, client.Status)
        Assert.Contains("There are no Password Reset Portal licenses available for more users.", client.Html)
    End Sub

    <Fact>
    Public Sub GridPagesSortsFiltersAndRefreshes()
        Db.Reset()
        For i As Integer = 1 To 12
            ' First names run downward from "L": i = 1 gives "L" for u01, and i = 12 gives "A" for
            ' u12.
            Db.AddUser("u" & i.ToString("00"), ChrW(AscW("M"c) - i), "Last")
        Next
        Dim client As PortalClient = PortalClient.SignedIn("admin").Open()
        ' Only the first 10 of the 12 users fit on the first page.
        Assert.Equal(10, client.UserIDs().Length)

        ' Page 2 holds the remaining two, u11 and u12.
        Assert.Equal({"u11", "u12"}, client.PostBack("RadGrid1", "Page$2").UserIDs())
        ' Sorting keeps page 2. Ascending names run A (u12) to L (u01), so the page shows K (u02)
        ' then L (u01).
        Assert.Equal({"u02", "u01"}, client.PostBack("RadGrid1", "Sort$FirstName").UserIDs())
        ' A second click reverses the order: L (u01) down to A (u12) leaves u11 and u12 on page 2.
        Assert.Equal({"u11", "u12"}, client.PostBack("RadGrid1", "Sort$FirstName").UserIDs())
        client.PostBack("RadGrid1", "Sort$FirstName")
        ' After a third click, a refresh shows u11 and u12 again, the order seen before any sort.
        Assert.Equal({"u11", "u12"}, client.PostBack("RadAjaxManager1", "").UserIDs())

        ' Lists the option texts of the UserID filter menu only: the text after that element's id,
        ' up to its first </select>.
        Dim offered As String() = Text.RegularExpressions.Regex.Matches(client.Html.Split({"id=""RadGrid1_FilterFunction_UserID"""}, StringSplitOptions.None)(1).Split({"</select>"}, StringSplitOptions.None)(0),
                                                                        "<option[^>]*>([^<]*)<").Cast(Of Text.RegularExpressions.Match)().Select(Function(m) m.Groups(1).Value).ToArray()
        Assert.Equal({"NoFilter", "Contains", "DoesNotContain", "StartsWith", "EndsWith", "EqualTo", "NotEqualTo", "GreaterThan", "LessThan", "GreaterThanOrEqualTo", "LessThanOrEqualTo"}, offered)

        ' "U1" matches u10, u11 and u12 but not u01, so the default filter ignores case.
        Assert.Equal({"u10", "u11", "u12"}, client.PostBack("RadGrid1$FilterText_UserID", "", "RadGrid1$FilterText_UserID", "U1").UserIDs())
        ' GreaterThan "u10" leaves only the IDs above it.
        Assert.Equal({"u11", "u12"}, client.PostBack("RadGrid1$FilterFunction_UserID", "", "RadGrid1$FilterFunction_UserID", "GreaterThan", "RadGrid1$FilterText_UserID", "u10").UserIDs())
        ' NoFilter brings back a full page of 10.
        Assert.Equal(10, client.PostBack("RadGrid1$FilterFunction_UserID", "", "RadGrid1$FilterFunction_UserID", "NoFilter").UserIDs().Length)
    End Sub
End Class
