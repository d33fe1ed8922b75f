Namespace Passwordstate

    Public Class Common

        ''' <summary>
        ''' Sends a browser with no signed-in user to the sign-in page, which returns it to path.
        ''' </summary>
        Public Shared Sub QuerySessionStatus(ByVal path As String)
            If CurrentUserID() = "" Then
                HttpContext.Current.Response.Redirect("/login.aspx?ReturnUrl=" & HttpUtility.UrlEncode(path), True)
            End If
        End Sub

        ''' <summary>
        ''' Gives the BaseColor class the site's base colour from the BaseColor appSetting.
        ''' </summary>
        Public Shared Function ReturnCSSStyling() As String
            Return "<style type=""text/css"">" & Environment.NewLine &
                ".BaseColor { background-color: " & ConfigurationManager.AppSettings("BaseColor") & "; }" & Environment.NewLine &
                "</style>"
        End Function

        Public Shared Sub AddDebugInfoData(ByVal category As String, ByVal details As String, ByVal type As String)
            Database.Execute("INSERT INTO DebugInfo (DateTime, Category, Details, Type) VALUES (@p0, @p1, @p2, @p3)", DateTime.Now, category, details, type)
        End Sub

    End Class

End Namespace
