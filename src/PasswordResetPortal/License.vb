Imports Passwordstate

Namespace PasswordResetPortal
    Public Module License
        ''' <summary>The licences held, or Nothing where there is no licence row.</summary>
        Private Function TotalLicenses() As String
            Dim total As String = Nothing
            For Each row As DataRow In Database.Query("SELECT NoLicenses FROM Licenses WHERE (LicenseType = 'Password Reset Portal')").Rows
                total = row("NoLicenses").ToString()
            Next
            Return total
        End Function

        Private Function UsersHeld() As Integer
            Return CInt(Database.Scalar("SELECT COUNT(*) FROM PasswordResetPortalUsers"))
        End Function

        ''' <summary>
        ''' Sets Session("TotalLicenseCount") from the licence row, and Session("AvailableLicenseCount")
        ''' to that total less the portal's users. With no row, the session values stay.
        ''' </summary>
        Public Sub QueryAvailableLicenses()
            Dim errorMessage As String = ""
            Try
                Dim total As String = TotalLicenses()
                If total IsNot Nothing Then
                    HttpContext.Current.Session("TotalLicenseCount") = total
                    HttpContext.Current.Session("AvailableLicenseCount") = (CInt(total) - UsersHeld()).ToString()
                End If
            Catch ex As Exception
                If ex.Message = "RedirectException" Or ex.Message = "Padding is invalid and cannot be removed." Then
                    errorMessage = "/error/dataintegrityerror.aspx?method=" & HttpContext.Current.Server.UrlEncode(Reflection.MethodBase.GetCurrentMethod().Name)
                    HttpContext.Current.Response.Redirect(errorMessage, True)
                Else
                    HttpContext.Current.Session("ErrorCode") = ex.Message.ToString()
                    HttpContext.Current.Session("stacktrace") = ex.StackTrace.ToString()
                    Common.AddDebugInfoData("General Error", "Error Code = " & ex.Message.ToString() & ", StackTrace = " & ex.StackTrace.ToString(), "Error")
                End If
            End Try
        End Sub

        ''' <summary>
        ''' True only when a licence is free for one more user; otherwise tells the user on the
        ''' page that none is.
        ''' </summary>
        Public Function CheckLicenseCount() As Boolean
            Dim total As String = TotalLicenses()
            If total IsNot Nothing AndAlso CInt(total) - UsersHeld() >= 1 Then Return True
            Dim page As Page = CType(HttpContext.Current.Handler, Page)
            ScriptManager.RegisterStartupScript(page, GetType(License), "LicenseCheck",
                "alert('There are no Password Reset Portal licenses available for more users. Please buy more licenses first.');", True)
            Return False
        End Function
    End Module
End Namespace
