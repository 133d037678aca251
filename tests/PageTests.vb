Imports System.IO
Imports System.Net

''' <summary>Opening the page, its grid layout and its export, through the page as served.</summary>
Public Class PageTests
    <Fact>
    Public Sub OpeningThePageNeedsSignInAndTheRole()
        Db.Reset()
        Db.AddUser("ann", "Ann", "Lee", "ann@example.com", True)

        ' An unsigned request is answered with a redirect to the sign-in page, with the page's
        ' path URL-encoded in ReturnUrl.
        Dim anonymous As PortalClient = New PortalClient().Open()
        Assert.Equal(HttpStatusCode.Found, anonymous.Status)
        Assert.Equal("/signin.aspx?ReturnUrl=%2fadmin%2fpasswordresetportal%2fusers%2fdefault.aspx", anonymous.Location)

        ' "someone" is signed in but has no SecurityAdminRoles row, so the page sends it to the
        ' error page instead.
        Assert.Equal("/error/nonsecurityadmin.aspx", PortalClient.SignedIn("someone").Open().Location)

        Dim admin As PortalClient = PortalClient.SignedIn("admin").Open()
        Assert.Equal(HttpStatusCode.OK, admin.Status)
        Assert.Contains("<style type=""text/css"">.BaseColor { background-color: #0072c6 !important; }</style>", admin.Html)
        Assert.Contains("background-image: url('/WebResource.axd?", admin.Html)
        Assert.Contains("document.getElementById(""RadAjaxManager1"").ajaxRequest();" & vbCrLf & "    }" & vbCrLf & "</script>", admin.Html)
        ' Only the one user added after Reset appears in the grid.
        Assert.Equal({"ann"}, admin.UserIDs())
    End Sub

    <Fact>
    Public Sub GridLayoutIsKeptForTheUserAndResolution()
        Db.Reset()
        ' The 25 users run from user01 to user25, so a page of 10, a page of 20 and all records
        ' each show a different count.
        For i As Integer = 1 To 25
            Db.AddUser("user" & i.ToString("00"), "First", "Last")
        Next

        ' The second argument is the screen resolution. The saved layout is looked up by both user
        ' and resolution, so the 800x600 client below still gets the default of 10.
        Dim client As PortalClient = PortalClient.SignedIn("admin", "1280x1024").Open()
        Assert.Equal(10, client.UserIDs().Length)
        client.PostBack("GridActionsComboBox", "", "GridActionsComboBox", "20")
        Assert.Equal(20, client.UserIDs().Length)
        Assert.Contains("displayPopupMessage('Grid Settings Successfully Saved.');", client.Html)

        Dim again As PortalClient = PortalClient.SignedIn("admin", "1280x1024").Open()
        Assert.Equal(20, again.UserIDs().Length)
        Assert.Equal(10, PortalClient.SignedIn("admin", "800x600").Open().UserIDs().Length)

        ' "0" shows all 25 records at once.
        again.PostBack("GridActionsComboBox", "", "GridActionsComboBox", "0")
        Assert.Equal(25, again.UserIDs().Length)
        Dim all As PortalClient = PortalClient.SignedIn("admin", "1280x1024").Open()
        Assert.Equal(25, all.UserIDs().Length)
        ' Saving while all records show keeps all records.
        all.PostBack("GridActionsComboBox", "", "GridActionsComboBox", "Save")
        Assert.Equal(25, PortalClient.SignedIn("admin", "1280x1024").Open().UserIDs().Length)
    End Sub

    <Fact>
    Public Sub ExportWritesTheSearchedUsersAsCsvAlone()
        Db.Reset()
        Db.AddUser("ann", "Ann", "Lee", "ann@example.com", True)
        Db.AddUser("bob", "Bob", "Smith, Jr", "bob@example.com")

        ' The search "smith" matches only bob. The response is the CSV alone, with no page markup.
        Dim client As PortalClient = PortalClient.SignedIn("admin").Open().PostBack("ExportButton", "", "UserSearch", "smith")
        Assert.Equal("text/csv", client.ContentType)
        ' Only the surname, which holds a comma, is quoted. The row ends with a trailing comma
        ' before the newline.
        Assert.Equal("bob,Bob,""Smith, Jr"",bob@example.com,False,False,,,0," & Environment.NewLine, client.Html)
    End Sub

    <Fact>
    Public Sub CsvHeaderTakesTheGivenNamesAndFieldsAreQuoted()
        Dim table As New DataTable()
        table.Columns.Add("UserID")
        table.Columns.Add("Surname")
        table.Columns.Add("LastLogin", GetType(DateTime))
        table.Columns.Add("SID")
        table.Rows.Add("ann", "O""Neil" & vbLf & "Lee", New DateTime(2026, 1, 2, 3, 4, 5), "S-1")
        Dim writer As New StringWriter()

        ' The header row shows "Login" for UserID and "Family Name" for Surname, while LastLogin
        ' and SID keep their own names. The date is formatted as yyyy-MM-dd HH:mm, so 03:04:05
        ' becomes 03:04.
        Passwordstate.Common.CreateCSVfile(True, table, "yyyy-MM-dd HH:mm", "", "Family Name", "", "Login", "", "", "", " ", "", "", writer, False, {"SID"})

        Dim nl As String = Environment.NewLine
        ' The field that holds a quote and a line feed is the only one quoted, with its quote
        ' doubled: O"Neil becomes "O""Neil…". The other fields stay bare.
        Assert.Equal("Login,Family Name,LastLogin,SID" & nl & "ann,""O""""Neil" & vbLf & "Lee"",2026-01-02 03:04,S-1" & nl, writer.ToString())
    End Sub
End Class
