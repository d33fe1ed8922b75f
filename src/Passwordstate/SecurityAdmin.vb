Namespace Passwordstate

    Public Class SecurityAdmin

        ''' <summary>
        ''' True when the signed-in user holds that security administrator role.
        ''' </summary>
        Public Shared Function QueryIfSecurityAdminRole(ByVal role As String) As Boolean
            Dim dt As DataTable = Database.Query("SELECT UserID FROM SecurityAdministrators WHERE UserID = @p0 AND Role = @p1", CurrentUserID(), role)
            Return dt.Rows.Count > 0
        End Function

    End Class

End Namespace
