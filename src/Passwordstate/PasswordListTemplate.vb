Namespace Passwordstate

    Public Class PasswordListTemplate

        ''' <summary>
        ''' The templates with those IDs: ID, name and image file name ("" for none).
        ''' </summary>
        Public Shared Function QueryPasswordListTemplates_Admin(ByVal ids() As String) As DataTable
            Return Database.Query("SELECT PasswordListTemplateID, PasswordList, ImageFileName FROM PasswordListTemplates WHERE PasswordListTemplateID IN (" & ParameterList(ids.Length) & ")", ids)
        End Function

        ''' <summary>
        ''' One row per access entry of those templates. A user's entry has no SecurityGroupID and
        ''' ADSecurityGroup False; a group's has no UserID. SiteID is the user's or group's site.
        ''' </summary>
        Public Shared Function QueryPasswordListTemplatesACL(ByVal ids() As String) As DataTable
            Dim dt As DataTable = Database.Query("SELECT acl.PasswordListTemplateACLID, acl.Permissions, acl.SecurityGroupID, sg.ADSecurityGroup, acl.UserID, " &
                "CASE WHEN acl.UserID IS NULL THEN sg.SecurityGroupName ELSE ua.FirstName || ' ' || ua.Surname END AS UserSecurityGroup, " &
                "acl.MobileAccess, COALESCE(ua.SiteID, sg.SiteID) AS SiteID " &
                "FROM PasswordListTemplatesACL acl " &
                "LEFT JOIN UserAccounts ua ON ua.UserID = acl.UserID " &
                "LEFT JOIN SecurityGroups sg ON sg.SecurityGroupID = acl.SecurityGroupID " &
                "WHERE acl.PasswordListTemplateID IN (" & ParameterList(ids.Length) & ")", ids)
            ' The page compares ADSecurityGroup with a string on every row, which Mono's Visual
            ' Basic run-time refuses for DBNull, so a user's row holds False.
            For Each dr As DataRow In dt.Rows
                If IsDBNull(dr("ADSecurityGroup")) Then dr("ADSecurityGroup") = False
            Next
            Return dt
        End Function

        Public Shared Sub ToggleTemplateMobileAccess(ByVal passwordListTemplateACLID As String)
            Database.Execute("UPDATE PasswordListTemplatesACL SET MobileAccess = CASE WHEN MobileAccess = 1 THEN 0 ELSE 1 END WHERE PasswordListTemplateACLID = @p0", passwordListTemplateACLID)
        End Sub

        ''' <summary>
        ''' Sets the entry's permissions to "V", "M" or "A"; its mobile access stays as passed.
        ''' </summary>
        Public Shared Sub ModifyTemplateAccess(ByVal passwordListTemplateACLID As String, ByVal memberType As String, ByVal id As String, ByVal passwordListTemplateID As String, ByVal passwordListTemplate As String, ByVal securityGroupName As String, ByVal permissions As String, ByVal mobileAccess As String)
            Database.Execute("UPDATE PasswordListTemplatesACL SET Permissions = @p0, MobileAccess = @p1 WHERE PasswordListTemplateACLID = @p2", permissions, CBool(mobileAccess), passwordListTemplateACLID)
        End Sub

        Public Shared Sub RemoveTemplateAccess(ByVal passwordListTemplateACLID As String, ByVal memberType As String, ByVal id As String, ByVal passwordListTemplateID As String, ByVal passwordListTemplate As String, ByVal securityGroupName As String, ByVal permissions As String)
            Database.Execute("DELETE FROM PasswordListTemplatesACL WHERE PasswordListTemplateACLID = @p0 AND PasswordListTemplateID = @p1", passwordListTemplateACLID, passwordListTemplateID)
        End Sub

    End Class

End Namespace
