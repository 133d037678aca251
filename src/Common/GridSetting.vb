Imports Telerik.Web.UI

Namespace Passwordstate
    ''' <summary>The signed-in user's page size for a grid at a screen resolution; 0 stands for all rows.</summary>
    Public Module GridSetting
        ''' <summary>
        ''' The grid argument is not read, and only pageSize is stored; a Nothing screenResolution
        ''' is stored as "", the same value LoadGridSettings looks it up by.
        ''' </summary>
        Public Sub SaveGridSettings(gridName As String, screenResolution As String, grid As RadGrid, pageSize As Integer)
            Database.Execute("REPLACE INTO GridSettings (UserID, GridName, ScreenResolution, PageSize) VALUES (@userID, @gridName, @screenResolution, @pageSize)",
                             "@userID", HttpContext.Current.Session("UserID"), "@gridName", gridName, "@screenResolution", If(screenResolution, ""), "@pageSize", pageSize)
        End Sub

        Public Sub LoadGridSettings(gridName As String, screenResolution As String, grid As RadGrid)
            Dim pageSize As Object = Database.Scalar("SELECT PageSize FROM GridSettings WHERE UserID = @userID AND GridName = @gridName AND ScreenResolution = @screenResolution",
                                                     "@userID", HttpContext.Current.Session("UserID"), "@gridName", gridName, "@screenResolution", If(screenResolution, ""))
            ' With no saved row, the grid keeps its own paging settings.
            If pageSize Is Nothing Then Return
            ' A saved 0 turns paging off so that every row shows; any other value, such as 25,
            ' turns paging on with PageSize 25.
            grid.AllowPaging = CInt(pageSize) <> 0
            If grid.AllowPaging Then grid.PageSize = CInt(pageSize)
        End Sub
    End Module
End Namespace
