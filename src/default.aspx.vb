' Serves the admin page that lists portal user accounts in a Telerik grid, filtered by search text
' and account status, and lets a security administrator delete users, send enrollment emails,
' change paging, import from Active Directory and export a CSV. The grid's data always comes from
' User.QueryUsers through NeedDataSource, and every Rebind call re-runs that query and refreshes
' the license labels. Each row's data keys are packed into its menu items during binding and
' unpacked again when an item is clicked. Session carries state across requests: the passive-node
' flag, the license counts and the user chosen for editing.
Imports System.Data.SqlClient
Imports System.IO
Imports Telerik.Web.UI
Imports Telerik.Web.UI.GridExcelBuilder
Imports System.Configuration

Partial Class admin_passwordresetportal_users_default
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs the session check on every request, postbacks included; the setup below runs only on
    ''' the first GET.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Passwordstate.Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)
        If Not Page.IsPostBack Then
            
            litHead.Text = Environment.NewLine + Passwordstate.Common.ReturnCSSStyling()

            ' Restores the saved layout for this grid, keyed by the screen resolution held in
            ' session.
            Passwordstate.GridSetting.LoadGridSettings( "PR_UserAccounts", CType(Session("ScreenResolution"), String), RadGrid1)
            
            ' Users without the user-management admin role are sent to an error page, and passing
            ' True ends the response so nothing below runs.
            If Passwordstate.SecurityAdmin.QueryIfSecurityAdminRole( "PR User Account Management") = False Then
                Response.Redirect("/error/nonsecurityadmin.aspx",True)
            End If

            PasswordResetPortal.License.QueryAvailableLicenses()

            ' Session holds the count as a string, so this compares against "0"; with no licenses
            ' at all the buy button is hidden.
            If Session("TotalLicenseCount") = "0" Then
                BuyLicensesButton.Visible = False
            End If

            UserSearch.Focus()

            ' On a passive node every action that changes data is switched off, including the
            ' client-side handler of the import button.
            If Session("PassiveNode") = True Then
                GridActionsComboBox.Enabled = False
                BulkActionsCombobox.Enabled = False

                ImportADButton.Enabled = False
                ImportADButton.OnClientClick = Nothing
                ImportADButton.CssClass = "stLink_Disabled"
            End If
        End If
    End Sub


    ''' <summary>
    ''' Reads the portal's license row and stores its NoLicenses value as a string in
    ''' Session("TotalLicenseCount"). If several rows match, the last one read wins; with no rows
    ''' the session value is left as it was.
    ''' </summary>
    Public shared Sub QueryAvailableLicenses()

        Dim url As String = ""
        Dim errorMessage As String = ""
        Dim errorMessageDetail As String = ""

        Try

            ' The OLE DB provider prefix is prepended to the shared application connection string.
            Dim cnApp As New Data.oledb.oledbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
            cnApp.Open()

            Dim dr01 As Data.oledb.oledbDataReader
            Dim sSQL01 As String = "SELECT NoLicenses "
            sSQL01 = sSQL01 & "FROM Licenses "
            sSQL01 = sSQL01 & "WHERE (LicenseType = 'Password Reset Portal')"
            Dim myCommand01 As New Data.oledb.oledbCommand(sSQL01, cnApp)

            dr01 = myCommand01.ExecuteReader()
            If dr01.HasRows = True Then
                Do While dr01.Read()
                    System.Web.HttpContext.Current.Session("TotalLicenseCount") = dr01("NoLicenses").ToString()
                Loop
            End If
            dr01.Dispose()
            myCommand01.Dispose()

            cnApp.Dispose()

        Catch ex As Exception

            ' These two messages go to the data-integrity error page, with the method name
            ' URL-encoded in the query string; errorMessage is still empty here, so that URL is
            ' always built.
            If ex.Message = "RedirectException" Or ex.Message = "Padding is invalid and cannot be removed." Then
                If errorMessage.ToString = "" Then
                    errorMessage = "/error/dataintegrityerror.aspx?method=" & System.Web.HttpContext.Current.Server.UrlEncode(System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If
                System.Web.HttpContext.Current.Response.Redirect(errorMessage, True)
            Else
                ' Any other error is kept in session and written to the debug log, and execution
                ' carries on with no redirect.
                System.Web.HttpContext.Current.Session("ErrorCode") = ex.Message.ToString()
                System.Web.HttpContext.Current.Session("stacktrace") = ex.StackTrace.ToString()
                Passwordstate.Common.AddDebugInfoData("General Error", "Error Code = " & ex.Message.ToString() & ", StackTrace = " & ex.StackTrace.ToString(), "Error")
            End If

        End Try

    End Sub


    ''' <summary>
    ''' Handles the per-row action menu. Each item's Value holds five fields joined by "¿": user ID,
    ''' first name, surname, enrolled flag and email address. For example, "7¿Ann¿Lee¿True¿" splits
    ''' into values(0)="7" through values(4)="", so this relies on none of the fields containing
    ''' that character.
    ''' </summary>
    Protected Sub RadMenu1_ItemClick(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadMenuEventArgs)
        Dim VerificationPolicyID As String = ""
        Dim packedValues As String = e.Item.Value
        Dim values() As String = packedValues.Split("¿"c)
        ' The selected user is stored in session before the action is chosen, so it is set for
        ' every menu choice.
        Session("ForUserID") = values(0)
        Session("ForFirstName") = values(1)
        Session("ForSurname") = values(2)

        Select Case e.Item.Text

            Case "Delete"
                PasswordResetPortal.User.DeleteUserAccount(values(0), values(1), values(2))
                RadGrid1.Rebind()

            ' The three email cases differ only in the template number (1, 2 or 3) passed to
            ' SendEnrollmentEmailToUser.
            Case "Send Enrollment Email 1"
                Dim dt As DataTable = PasswordResetPortal.VerificationPolicy.QueryVerificationPolicyForUser(values(0))
                If dt.Rows.Count <> 0 Then

                    ' If the user has several policy rows, the last row's ID is the one used.
                    For Each r As DataRow In dt.Rows
                        VerificationPolicyID = r("VerificationPolicyID").ToString()
                    Next

                    ' Arguments are the policy ID, the template number, the user ID, the email
                    ' address (values(4)) and the first name (values(1)).
                    PasswordResetPortal.VerificationPolicy.SendEnrollmentEmailToUser(VerificationPolicyID, 1, values(0), values(4), values(1))
                    RadGrid1.Rebind()
                    Dim script As String = "displayPopupMessage('Email Notification Successfully Sent');"
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "runJavaScript", script, True)
                Else
                    Dim script As String = "alert('There is no Verification Policy applied for the user, so the email cannot be sent.');"
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "runJavaScript", script, True)
                End If
                dt.Dispose()

            Case "Send Enrollment Email 2"
                Dim dt As DataTable = PasswordResetPortal.VerificationPolicy.QueryVerificationPolicyForUser(values(0))
                If dt.Rows.Count <> 0 Then

                    For Each r As DataRow In dt.Rows
                        VerificationPolicyID = r("VerificationPolicyID").ToString()
                    Next

                    PasswordResetPortal.VerificationPolicy.SendEnrollmentEmailToUser(VerificationPolicyID, 2, values(0), values(4), values(1))
                    RadGrid1.Rebind()
                    Dim script As String = "displayPopupMessage('Email Notification Successfully Sent');"
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "runJavaScript", script, True)
                Else
                    Dim script As String = "alert('There is no Verification Policy applied for the user, so the email cannot be sent.');"
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "runJavaScript", script, True)
                End If
                dt.Dispose()

            Case "Send Enrollment Email 3"
                Dim dt As DataTable = PasswordResetPortal.VerificationPolicy.QueryVerificationPolicyForUser(values(0))
                If dt.Rows.Count <> 0 Then

                    For Each r As DataRow In dt.Rows
                        VerificationPolicyID = r("VerificationPolicyID").ToString()
                    Next

                    PasswordResetPortal.VerificationPolicy.SendEnrollmentEmailToUser(VerificationPolicyID, 3, values(0), values(4), values(1))
                    RadGrid1.Rebind()
                    Dim script As String = "displayPopupMessage('Email Notification Successfully Sent');"
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "runJavaScript", script, True)
                Else
                    Dim script As String = "alert('There is no Verification Policy applied for the user, so the email cannot be sent.');"
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "runJavaScript", script, True)
                End If
                dt.Dispose()

        End Select

    End Sub


    ''' <summary>
    ''' Builds each data row's action menu. The same packed key string goes onto all four items, so
    ''' the click handler can recover the row without a postback lookup by index.
    ''' </summary>
    Protected Sub RadGrid1_ItemDataBound(sender As Object, e As GridItemEventArgs) Handles RadGrid1.ItemDataBound

        If TypeOf e.Item Is GridDataItem Then

            Dim menu As RadMenu = CType(e.Item.FindControl("RadMenu1"), RadMenu)

            Dim accountUserID As String = e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)("UserID").ToString()
            Dim firstName As String = e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)("FirstName").ToString()
            Dim surname As String = e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)("Surname").ToString()
            Dim enrolled As String = e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)("Enrolled").ToString()
            Dim emailAddress As String = e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)("EmailAddress").ToString()
            Dim packedValues As String = accountUserID + "¿" + firstName + "¿" + surname + "¿" + enrolled + "¿" + emailAddress

            menu.FindItemByText("Delete").Value = packedValues
            menu.FindItemByText("Send Enrollment Email 1").Value = packedValues
            menu.FindItemByText("Send Enrollment Email 2").Value = packedValues
            menu.FindItemByText("Send Enrollment Email 3").Value = packedValues

            ' With no email address the three email items are disabled, and a tooltip explains
            ' why.
            If emailAddress = "" Then
                menu.FindItemByText("Send Enrollment Email 1").Enabled = False
                menu.FindItemByText("Send Enrollment Email 2").Enabled = False
                menu.FindItemByText("Send Enrollment Email 3").Enabled = False

                menu.FindItemByText("Send Enrollment Email 1").ToolTip = "User does not have an Email Address associated with their account."
                menu.FindItemByText("Send Enrollment Email 2").ToolTip = "User does not have an Email Address associated with their account."
                menu.FindItemByText("Send Enrollment Email 3").ToolTip = "User does not have an Email Address associated with their account."
            End If

            If Session("PassiveNode") = True Then
                menu.FindItemByText("Delete").Enabled = False
                menu.FindItemByText("Send Enrollment Email 1").Enabled = False
                menu.FindItemByText("Send Enrollment Email 2").Enabled = False
                menu.FindItemByText("Send Enrollment Email 3").Enabled = False
            End If

        End If

    End Sub


    ''' <summary>
    ''' EditUser passes the user ID to edit.aspx through session rather than through the query
    ''' string.
    ''' </summary>
    Protected Sub RadGrid1_ItemCommand(source As Object, e As GridCommandEventArgs) Handles RadGrid1.ItemCommand

        Select Case e.CommandName
            Case "EditUser"
                Session("ForUserID") = e.CommandArgument
                Response.Redirect("edit.aspx")
        End Select

    End Sub

    
    ''' <summary>
    ''' The combo's value is either a page size, "0" for no paging, or "Save". For example, picking
    ''' "50" turns paging on with 50 rows per page and saves 50. Picking "Save" while paging is off
    ''' saves 0.
    ''' </summary>
    Protected Sub GridActionsComboBox_SelectedIndexChanged(sender As Object, e As RadComboBoxSelectedIndexChangedEventArgs) Handles GridActionsComboBox.SelectedIndexChanged

        Dim value As String = GridActionsComboBox.SelectedValue
        Select Case value
            Case "0"
                RadGrid1.AllowPaging = False
            Case "Save"
                value = If(RadGrid1.AllowPaging, CStr(RadGrid1.PageSize), "0")
            Case Else
                RadGrid1.AllowPaging = True
                RadGrid1.PageSize = CInt(value)
        End Select
        Passwordstate.GridSetting.SaveGridSettings("PR_UserAccounts", CType(Session("ScreenResolution"), String), RadGrid1, CInt(value))
        ' Returns to the first page, because the old page index may not exist under the new page
        ' size.
        RadGrid1.CurrentPageIndex = 0
        RadGrid1.Rebind()
        ' Sets the combo back to its placeholder text, so choosing the same option again raises
        ' the event again.
        GridActionsComboBox.SelectedValue = "Grid Layout Actions..."

        Dim script As String = "displayPopupMessage('Grid Settings Successfully Saved.');"
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "runJavaScript", script, True)
    End Sub

    ''' <summary>
    ''' Goes to the AD import page only when the license check returns True; otherwise the user
    ''' stays on this page.
    ''' </summary>
    Protected Sub ImportADButton_Click(sender As Object, e As EventArgs) Handles ImportADButton.Click

        If PasswordResetPortal.License.CheckLicenseCount() Then
            Response.Redirect("importad.aspx")
        End if

    End Sub

    ''' <summary>
    ''' This is the grid's only data source, and it is also where the license labels are refreshed,
    ''' so each rebind updates both.
    ''' </summary>
    Protected Sub RadGrid1_NeedDataSource(source As Object, e As GridNeedDataSourceEventArgs) Handles RadGrid1.NeedDataSource
        RadGrid1.DataSource = PasswordResetPortal.User.QueryUsers("", UserSearch.Text, AccountStatusFilter.SelectedValue)
        UpdateLicenseCount()
    End Sub

    ''' <summary>
    ''' Trims the grid's filter menu down to the listed operators. The index only advances when an
    ''' item is kept, because RemoveAt shifts the next item into slot i. For example, with
    ''' [NoFilter, Between, Contains]: i=0 is kept, "Between" at 1 is removed, and Contains moves to
    ''' 1 and is kept.
    ''' </summary>
    Private Sub RadGrid1_Init(sender As Object, e As EventArgs) Handles RadGrid1.Init
        Dim filterMenu As GridFilterMenu = RadGrid1.FilterMenu
        Dim i As Integer = 0

        While i < filterMenu.Items.Count
            If filterMenu.Items(i).Text = "NoFilter" _
            Or filterMenu.Items(i).Text = "Contains" _
            Or filterMenu.Items(i).Text = "DoesNotContain" _
            Or filterMenu.Items(i).Text = "StartsWith" _
            Or filterMenu.Items(i).Text = "EndsWith" _
            Or filterMenu.Items(i).Text = "EqualTo" _
            Or filterMenu.Items(i).Text = "NotEqualTo" _
            Or filterMenu.Items(i).Text = "GreaterThan" _
            Or filterMenu.Items(i).Text = "LessThan" _
            Or filterMenu.Items(i).Text = "GreaterThanOrEqualTo" _
            Or filterMenu.Items(i).Text = "LessThanOrEqualTo" Then

                i = i + 1
            Else
                filterMenu.Items.RemoveAt(i)
            End If
        End While
    End Sub

    ''' <summary>
    ''' A client-side AJAX request resets the grid by dropping its sort and grouping before it
    ''' rebinds.
    ''' </summary>
    Protected Sub RadAjaxManager1_AjaxRequest(sender As Object, e As AjaxRequestEventArgs) Handles RadAjaxManager1.AjaxRequest
        RadGrid1.MasterTableView.SortExpressions.Clear()
        RadGrid1.MasterTableView.GroupByExpressions.Clear()
        RadGrid1.Rebind()
    End Sub

    ''' <summary>
    ''' Re-queries the licenses and then shows whatever counts that query has left in session.
    ''' </summary>
    Public Sub UpdateLicenseCount()
        PasswordResetPortal.License.QueryAvailableLicenses()
        TotalLicenseCount.Text = CType(Session("TotalLicenseCount"), String)
        AvailableLicenseCount.Text = CType(Session("AvailableLicenseCount"), String)
    End Sub

    Protected Sub BulkActionsCombobox_SelectedIndexChanged(sender As Object, e As RadComboBoxSelectedIndexChangedEventArgs) Handles BulkActionsCombobox.SelectedIndexChanged

        ' Only the "Delete" choice is acted on; any other value just resets the combo.
        If BulkActionsCombobox.SelectedValue = "Delete" Then

            If RadGrid1.SelectedItems.Count = 0 Then
                RadAjaxManager1.Alert("You have not selected any User Accounts to process.")
            Else

                ' Each selected row is deleted using its own data keys, with one call per user.
                For Each item As GridDataItem In RadGrid1.SelectedItems
                    PasswordResetPortal.User.DeleteUserAccount(CStr(item.GetDataKeyValue("UserID")), CStr(item.GetDataKeyValue("FirstName")), CStr(item.GetDataKeyValue("Surname")))
                Next

                RadGrid1.Rebind()

                Dim script As String = "displayPopupMessage(""User Accounts have been successfully deleted."");"
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "javascriptFunction", script, True)

            End If

        End if

        ' Clears the selection so the same bulk action can be picked again.
        BulkActionsCombobox.SelectedValue = ""

    End Sub

    ''' <summary>
    ''' Rebind raises NeedDataSource, which queries again with the current search text and status
    ''' filter.
    ''' </summary>
    Private Sub SearchButton_Click(sender As Object, e As EventArgs) Handles SearchButton.Click
        RadGrid1.DataSource = PasswordResetPortal.User.QueryUsers("", UserSearch.Text, AccountStatusFilter.SelectedValue)
        RadGrid1.Rebind()
    End Sub

    ''' <summary>
    ''' Streams the same filtered user list straight into the response as CSV, without a header row
    ''' and using the general ("G") date format.
    ''' </summary>
    Protected Sub ExportButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExportButton.Click

        Dim includeHeader As Boolean = False
        Dim dataTable As DataTable = PasswordResetPortal.User.QueryUsers("", UserSearch.Text, AccountStatusFilter.SelectedValue)
        Dim dateFormat As String = "G"
        ' These column names are passed as empty strings.
        Dim firstNameCol As String = ""
        Dim surnameCol As String = ""
        Dim emailAddressCol As String = ""
        Dim usernameCol As String = ""
        Dim enrolledCol As String = ""
        Dim enrollmentExpiredCol As String = ""
        Dim lastEnrollmentReminderEmailCol As String = ""
        Dim lastLoginCol As String = ""
        Dim logonCountCol As String = ""
        Dim verificationPolicyNameCol As String = ""
        Dim sw As TextWriter = Response.Output
        Dim filterColumns As Boolean = True
        ' With column filtering on, the SID column is left out of the export.
        Dim excludeColumns As String() = {"SID"}

        Passwordstate.Common.CreateCSVfile( includeHeader, dataTable, dateFormat, firstNameCol, surnameCol, emailAddressCol, usernameCol, enrolledCol, enrollmentExpiredCol, lastEnrollmentReminderEmailCol, lastLoginCol, logonCountCol, verificationPolicyNameCol, sw, filterColumns, excludeColumns)

    End Sub

End Class
