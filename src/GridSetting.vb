Namespace Passwordstate

' The signed-in user's page size for a grid and screen resolution; 0 = all rows.
Public Class GridSetting

    Public Shared Sub LoadGridSettings(gridName As String, screenResolution As String, grid As RadGrid)
        Dim settings = Common.Query("SELECT PageSize FROM GridSettings WHERE UserID = @p0 AND GridName = @p1 AND ScreenResolution = @p2",
                                    HttpContext.Current.Session("UserID"), gridName, screenResolution)
        ' With no saved row, the grid keeps the paging set in its markup.
        If settings.Rows.Count > 0 Then
            Dim pageSize As Integer = settings.Rows(0)("PageSize")
            ' A saved 0 turns paging off and leaves PageSize as it was. A saved 25 turns paging on
            ' with 25 rows a page.
            grid.AllowPaging = pageSize > 0
            If pageSize > 0 Then grid.PageSize = pageSize
        End If
    End Sub

    Public Shared Sub SaveGridSettings(gridName As String, screenResolution As String, grid As RadGrid, pageSize As Integer)
        ' INSERT OR REPLACE overwrites only where a unique constraint clashes, so one row for each
        ' user, grid and resolution depends on such a key.
        Common.Query("INSERT OR REPLACE INTO GridSettings (UserID, GridName, ScreenResolution, PageSize) VALUES (@p0, @p1, @p2, @p3)",
                     HttpContext.Current.Session("UserID"), gridName, screenResolution, pageSize)
    End Sub

End Class
End Namespace
