Imports Telerik.Web.UI

Namespace Passwordstate

    ''' <summary>
    ''' The grid layout each user saves for a grid and screen resolution: "0" for all records,
    ''' otherwise the page size. A grid that shows all records is saved as "0".
    ''' </summary>
    Public Class GridSetting

        Public Shared Sub LoadGridSettings(ByVal gridName As String, ByVal screenResolution As String, ByVal grid As RadGrid)
            Dim dt As DataTable = Database.Query("SELECT Setting FROM GridSettings WHERE UserID = @p0 AND GridName = @p1 AND ScreenResolution = @p2", CurrentUserID(), gridName, screenResolution & "")
            If dt.Rows.Count = 0 Then Return
            Dim setting As String = dt.Rows(0)("Setting").ToString()
            If setting = "0" Then
                grid.AllowPaging = False
            Else
                grid.AllowPaging = True
                grid.PageSize = setting
            End If
        End Sub

        Public Shared Sub SaveGridSettings(ByVal gridName As String, ByVal screenResolution As String, ByVal grid As RadGrid, ByVal selectedValue As String)
            Database.Execute("DELETE FROM GridSettings WHERE UserID = @p0 AND GridName = @p1 AND ScreenResolution = @p2", CurrentUserID(), gridName, screenResolution & "")
            Database.Execute("INSERT INTO GridSettings (UserID, GridName, ScreenResolution, Setting) VALUES (@p0, @p1, @p2, @p3)", CurrentUserID(), gridName, screenResolution & "", If(grid.AllowPaging, selectedValue, "0"))
        End Sub

    End Class

End Namespace
