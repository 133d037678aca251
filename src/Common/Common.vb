Imports System.Configuration
Imports System.IO

Namespace Passwordstate
    Public Module Common
        ''' <summary>
        ''' Sends a visitor with no signed-in user to the sign-in page, with the path to come back
        ''' to, and ends the response.
        ''' </summary>
        Public Sub QuerySessionStatus(path As String)
            Dim context As HttpContext = HttpContext.Current
            If String.IsNullOrEmpty(CStr(context.Session("UserID"))) Then
                context.Response.Redirect(ConfigurationManager.AppSettings("SignInUrl") & "?ReturnUrl=" & HttpUtility.UrlEncode(path), True)
            End If
        End Sub

        ''' <summary>The head's style: the base colour for the class BaseColor.</summary>
        Public Function ReturnCSSStyling() As String
            Return "<style type=""text/css"">.BaseColor { background-color: " & ConfigurationManager.AppSettings("BaseColor") & " !important; }</style>"
        End Function

        Public Sub AddDebugInfoData(category As String, message As String, level As String)
            Database.Execute("INSERT INTO DebugInfo (DebugDate, Category, Message, Level) VALUES (NOW(), @category, @message, @level)",
                             "@category", category, "@message", message, "@level", level)
        End Sub

        ''' <summary>
        ''' Writes the table's rows to sw as CSV. The header names each column by its given name
        ''' where that is not blank. When sw is the current response's output, the response
        ''' carries the CSV alone, as a download, and ends after it.
        ''' </summary>
        Public Sub CreateCSVfile(includeHeader As Boolean, dataTable As DataTable, dateFormat As String, firstNameCol As String, surnameCol As String,
                                 emailAddressCol As String, usernameCol As String, enrolledCol As String, enrollmentExpiredCol As String,
                                 lastEnrollmentReminderEmailCol As String, lastLoginCol As String, logonCountCol As String,
                                 verificationPolicyNameCol As String, sw As TextWriter, filterColumns As Boolean, excludeColumns As String())
            Dim names As New Dictionary(Of String, String) From {
                {"FirstName", firstNameCol}, {"Surname", surnameCol}, {"EmailAddress", emailAddressCol}, {"UserID", usernameCol},
                {"Enrolled", enrolledCol}, {"EnrollmentExpired", enrollmentExpiredCol}, {"LastEnrollmentReminderEmail", lastEnrollmentReminderEmailCol},
                {"LastLogin", lastLoginCol}, {"LogonCount", logonCountCol}, {"VerificationPolicyName", verificationPolicyNameCol}}
            Dim columns As New List(Of DataColumn)()
            For Each column As DataColumn In dataTable.Columns
                If Not (filterColumns AndAlso Array.IndexOf(excludeColumns, column.ColumnName) >= 0) Then columns.Add(column)
            Next

            Dim context As HttpContext = HttpContext.Current
            Dim toResponse As Boolean = context IsNot Nothing AndAlso sw Is context.Response.Output
            If toResponse Then
                context.Response.Clear()
                context.Response.ContentType = "text/csv"
                context.Response.AddHeader("Content-Disposition", "attachment; filename=UserAccounts.csv")
            End If

            If includeHeader Then
                sw.WriteLine(String.Join(",", columns.Select(Function(column) CsvField(
                    If(names.ContainsKey(column.ColumnName) AndAlso Not String.IsNullOrWhiteSpace(names(column.ColumnName)), names(column.ColumnName), column.ColumnName)))))
            End If
            For Each row As DataRow In dataTable.Rows
                sw.WriteLine(String.Join(",", columns.Select(Function(column) CsvField(
                    If(TypeOf row(column) Is DateTime, CDate(row(column)).ToString(dateFormat), Convert.ToString(row(column)))))))
            Next

            If toResponse Then
                context.Response.End()
            End If
        End Sub

        Private Function CsvField(value As String) As String
            If value.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) < 0 Then Return value
            Return """" & value.Replace("""", """""") & """"
        End Function
    End Module
End Namespace
