' Code-behind for an admin page that lists the access entries of one password list template in a
' Telerik grid, and lets a security admin change, remove or toggle mobile access for each entry.
' On the first request, Page_Load checks the session and the admin role, restores the saved grid
' layout and shows the template's image. Both the page and the grid read the template ID from
' Session("PasswordListTemplateID"). ItemDataBound packs each row's keys into one "¿"-delimited
' string and stores it as the Value of every row-menu item; RadMenu1_ItemClick splits that string
' by position to call the template access methods and rebind. Session("PassiveNode") disables
' every write action, both at page level and per row.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls
Imports Passwordstate

Partial Class admin_templates_viewpermissions
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Not Page.IsPostBack Then

            ' Runs the session check before any page content is built.
            Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)

            litHead.Text = Environment.NewLine & Common.ReturnCSSStyling()

            ' Passing True to Redirect ends the response, so a caller without the template admin
            ' role never reaches the grid or data setup below.
            If SecurityAdmin.QueryIfSecurityAdminRole("PS Password List Templates") = False Then
                Response.Redirect("/error/nonsecurityadmin.aspx", True)
            End If

            ' The saved layout is applied before any data is loaded, so it takes effect on the
            ' first bind.
            GridSetting.LoadGridSettings("PasswordListTemplatePermissions", Session("ScreenResolution"), RadGrid1)

            PopulateFields()

            If HttpContext.Current.Session("FormsBasedAuthentication") = True Then
                AD_UI1.Visible = False
            End If

            ' On a passive node, clearing OnClientClick as well as disabling the button means no
            ' client script fires from it either.
            If Session("PassiveNode") = True Then

                GrantPermissionsButton.Enabled = False
                GrantPermissionsButton.OnClientClick = Nothing
                GrantPermissionsButton.CssClass = "stLink_Disabled"

                GridActionsComboBox.Enabled = False

            End If
        End If
    End Sub

    ''' <summary>
    ''' Looks up the template named in session through a one-element ID array and sets the header
    ''' image. If several rows come back, the image from the last row wins.
    ''' </summary>
    Sub PopulateFields()

        Try

            Dim dt As New DataTable

            Dim ID(0) As String
            ID(0) = Session("PasswordListTemplateID")

            dt = PasswordListTemplate.QueryPasswordListTemplates_Admin(ID)

            If dt.Rows.Count = 0 Then

                ' Records the page path and method name in session for the record-not-found page.
                HttpContext.Current.Session("FunctionCall") = "Page = " & Page.Request.Url.AbsolutePath & ", Method = " & System.Reflection.MethodBase.GetCurrentMethod().Name.ToString()
                ' Passing False leaves the response running, so execution still reaches dt.Dispose
                ' below.
                Response.Redirect("/error/recordnotfound.aspx", False)

            Else

                For Each dr As DataRow In dt.Rows

                    ' A blank image file name falls back to the generic key icon.
                    If Not dr("ImageFileName").ToString() = "" Then
                        PasswordListImage.ImageUrl = "~/images/lookupimages/" + dr("ImageFileName").ToString()
                    Else
                        PasswordListImage.ImageUrl = "~/images/bullet_key.png"
                    End If

                Next

            End If

            dt.Dispose()

        Catch ex As Exception
            ' Errors are stored in session and logged rather than rethrown, so the page still
            ' renders with whatever fields were already set.
            HttpContext.Current.Session("ErrorCode") = ex.Message.ToString()
            HttpContext.Current.Session("stacktrace") = ex.StackTrace.ToString()
            Common.AddDebugInfoData("General Error", "Error Code = " & ex.Message.ToString() & ", StackTrace = " & ex.StackTrace.ToString(), "Error")
        End Try

    End Sub

    ''' <summary>
    ''' sArr follows the order built in ItemDataBound: 0 ACL ID, 1 SecurityGroupID, 2 UserID, 3
    ''' account type, 4 UserSecurityGroup, 5 MobileAccess. Every case indexes up to its own
    ''' position, so the value must keep all six fields.
    ''' </summary>
    Protected Sub RadMenu1_ItemClick(sender As Object, e As RadMenuEventArgs)

        Dim arg As String = e.Item.Value.ToString()
        Dim sArr() As String = arg.Split("¿"c)

        ' Determine what type of access the Password is given
        Dim x As String = ""
        ' The three change-access cases only pick the permission letter here; the actual update
        ' happens in the If block after this Select. When Remove Access runs, x is still "".
        Select Case e.Item.Text
            Case "Change Access to 'View'"
                x = "V"
            Case "Change Access to 'Modify'"
                x = "M"
            Case "Change Access to 'Admin'"
                x = "A"
            Case "Enable/Disable Mobile Access"
                ' The toggle needs only the ACL entry ID.
                PasswordListTemplate.ToggleTemplateMobileAccess(sArr(0))
                RadGrid1.Rebind()
            Case "View Local Security Group Membership"
                ' The membership page reads the group ID from session; only the group name is
                ' URL-encoded, while the member type goes into the query string as is.
                Session("SecurityGroupID") = sArr(1)

                Dim url As String = "/passwords/shared/viewsecuritygroupmembership.aspx?SecurityGroupName=" + Server.UrlEncode(sArr(4)) + "&MemberType=" + sArr(3)
                Dim s As String = "top.openMyRadWindow('" + url + "', 450, 550);"
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "OpenWindow", s.ToString(), True)

                RadGrid1.Rebind()
            Case "View Active Directory Security Group Membership"
                Session("SecurityGroupID") = sArr(1)

                Dim url As String = "/passwords/shared/viewsecuritygroupmembership.aspx?SecurityGroupName=" + Server.UrlEncode(sArr(4)) + "&MemberType=" + sArr(3)
                Dim s As String = "top.openMyRadWindow('" + url + "', 450, 550);"
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "OpenWindow", s.ToString(), True)

                RadGrid1.Rebind()
            Case "Remove Access"

                ' User accounts are removed by UserID with an empty group name; both group types
                ' are removed by group ID and name. An unmatched type calls nothing but still
                ' rebinds.
                Select Case sArr(3)
                    Case "User Account"
                        PasswordListTemplate.RemoveTemplateAccess(sArr(0), "User Account", sArr(2), Session("PasswordListTemplateID"), Session("PasswordList"), "", x)
                    Case "Active Directory Security Group"
                        PasswordListTemplate.RemoveTemplateAccess(sArr(0), "Active Directory Security Group", sArr(1), Session("PasswordListTemplateID"), Session("PasswordList"), sArr(4), x)
                    Case "Local Security Group"
                        PasswordListTemplate.RemoveTemplateAccess(sArr(0), "Local Security Group", sArr(1), Session("PasswordListTemplateID"), Session("PasswordList"), sArr(4), x)
                End Select

                RadGrid1.Rebind()
        End Select

        ' For example, choosing Modify on a row whose value is "12¿¿5¿User Account¿¿True" sets x
        ' to "M" and calls ModifyTemplateAccess with ACL ID "12", UserID "5", an empty group name,
        ' "M" and "True".
        If e.Item.Text = "Change Access to 'View'" Or e.Item.Text = "Change Access to 'Modify'" Or e.Item.Text = "Change Access to 'Admin'" Then
            Select Case sArr(3)
                Case "User Account"
                    PasswordListTemplate.ModifyTemplateAccess(sArr(0), "User Account", sArr(2), Session("PasswordListTemplateID"), Session("PasswordList"), "", x, sArr(5))
                Case "Active Directory Security Group"
                    PasswordListTemplate.ModifyTemplateAccess(sArr(0), "Active Directory Security Group", sArr(1), Session("PasswordListTemplateID"), Session("PasswordList"), sArr(4), x, sArr(5))
                Case "Local Security Group"
                    PasswordListTemplate.ModifyTemplateAccess(sArr(0), "Local Security Group", sArr(1), Session("PasswordListTemplateID"), Session("PasswordList"), sArr(4), x, sArr(5))
            End Select

            RadGrid1.Rebind()

        End If

    End Sub

    ''' <summary>
    ''' Runs for each data row. It tailors that row's menu to the row's permission, account type,
    ''' site and node state, and attaches the row's key string to every item.
    ''' </summary>
    Protected Sub RadGrid1_ItemDataBound(ByVal sender As Object, ByVal e As GridItemEventArgs) Handles RadGrid1.ItemDataBound

        If TypeOf e.Item Is GridDataItem Then

            Dim RadMenu1 As RadMenu = CType(e.Item.FindControl("RadMenu1"), RadMenu)

            ' Get Current PasswordListTemplateACLID, Permissions, SecurityGroupID and UserID for current Grid Item ...
            Dim PasswordListTemplateACLID = (CType(e.Item, GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("PasswordListTemplateACLID").ToString)
            Dim Permissions = (CType(e.Item, GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("Permissions").ToString)
            Dim SecurityGroupID = (CType(e.Item, GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("SecurityGroupID").ToString)
            Dim SecurityGroupName = (CType(e.Item, GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("ADSecurityGroup").ToString)
            Dim UserID = (CType(e.Item, GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("UserID").ToString)
            Dim PasswordListTemplateID As Integer = Session("PasswordListTemplateID")
            Dim UserSecurityGroup = (CType(e.Item, GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("UserSecurityGroup").ToString)
            Dim MobileAccess = (CType(e.Item, GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("MobileAccess").ToString)

            Dim Type As String = ""
            Dim SiteID As String = (CType(e.Item, GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("SiteID").ToString)

            ' Determine what type of Account this is ...
            If UserID <> "" Then
                ' A non-empty UserID marks a user; otherwise an ADSecurityGroup value of "True"
                ' marks a directory group, and anything else a local group. These strings must
                ' match the Case labels in RadMenu1_ItemClick exactly.
                Type = "User Account"
            ElseIf SecurityGroupName = "True" Then
                Type = "Active Directory Security Group"
            Else
                Type = "Local Security Group"
            End If

            ' Determine which options to disable in the menus
            Select Case Permissions
                ' Disables the item for the level the entry already has, so only a real change can
                ' be chosen.
                Case "V"
                    RadMenu1.FindItemByText("Change Access to 'View'").Enabled = False
                Case "M"
                    RadMenu1.FindItemByText("Change Access to 'Modify'").Enabled = False
                Case "A"
                    RadMenu1.FindItemByText("Change Access to 'Admin'").Enabled = False
            End Select

            ' Determine if we should display the 'View Membership' option, based on type ...
            If SecurityGroupID <> "" Then
                If SecurityGroupName = "True" Then
                    RadMenu1.FindItemByText("View Active Directory Security Group Membership").Visible = True
                Else
                    RadMenu1.FindItemByText("View Local Security Group Membership").Visible = True
                End If
            End If

            ' Generate value that I need for every menu item ...
            Dim Value As String = PasswordListTemplateACLID + "¿" + SecurityGroupID + "¿" + UserID + "¿" + Type + "¿" + UserSecurityGroup + "¿" + MobileAccess

            RadMenu1.FindItemByText("Change Access to 'View'").Value = Value
            RadMenu1.FindItemByText("Change Access to 'Modify'").Value = Value
            RadMenu1.FindItemByText("Change Access to 'Admin'").Value = Value
            RadMenu1.FindItemByText("Enable/Disable Mobile Access").Value = Value
            RadMenu1.FindItemByText("View Local Security Group Membership").Value = Value
            RadMenu1.FindItemByText("View Active Directory Security Group Membership").Value = Value
            RadMenu1.FindItemByText("Remove Access").Value = Value

            ' The session flag is compared with the string "False".
            If Session("MobileAccessEnabled") = "False" Then
                RadMenu1.FindItemByText("Enable/Disable Mobile Access").Enabled = False
                RadMenu1.FindItemByText("Enable/Disable Mobile Access").ToolTip = "Mobile Access has been disabled by your Security Administrator(s)"
            End If

            ' Any SiteID other than "0" limits the entry to View, so Modify and Admin are disabled
            ' and given an explanation tooltip.
            If SiteID <> "0" Then
                RadMenu1.FindItemByText("Change Access to 'Modify'").Enabled = False
                RadMenu1.FindItemByText("Change Access to 'Modify'").ToolTip = "Users And Security Groups for non 'Internal' Site Locations can only have View access."

                RadMenu1.FindItemByText("Change Access to 'Admin'").Enabled = False
                RadMenu1.FindItemByText("Change Access to 'Admin'").ToolTip = "Users And Security Groups for non 'Internal' Site Locations can only have View access."
            End If

            ' Every write item is disabled on a passive node, while the two membership views stay
            ' usable.
            If Session("PassiveNode") = True Then

                RadMenu1.FindItemByText("Change Access to 'View'").Enabled = False
                RadMenu1.FindItemByText("Change Access to 'Modify'").Enabled = False
                RadMenu1.FindItemByText("Change Access to 'Admin'").Enabled = False
                RadMenu1.FindItemByText("Enable/Disable Mobile Access").Enabled = False
                RadMenu1.FindItemByText("Remove Access").Enabled = False

            End If

        End If


    End Sub

    ''' <summary>
    ''' "0" turns paging off. "Save" keeps the current page size and saves it. Any other value
    ''' becomes the page size, so selecting "50" enables paging at 50 rows and saves "50".
    ''' </summary>
    Protected Sub GridActionsComboBox_SelectedIndexChanged(sender As Object, e As RadComboBoxSelectedIndexChangedEventArgs) Handles GridActionsComboBox.SelectedIndexChanged

        Dim SelectedValue As String = GridActionsComboBox.SelectedValue

        If SelectedValue = "0" Then

            RadGrid1.AllowPaging = False

        ElseIf SelectedValue = "Save" Then

            SelectedValue = RadGrid1.PageSize.ToString()

        Else

            RadGrid1.AllowPaging = True
            RadGrid1.PageSize = SelectedValue

        End If

        GridSetting.SaveGridSettings("PasswordListTemplatePermissions", Session("ScreenResolution"), RadGrid1, SelectedValue)

        ' Returns to the first page before rebinding with the new paging.
        RadGrid1.CurrentPageIndex = 0
        RadGrid1.Rebind()

        ' reset combo on postback ...
        GridActionsComboBox.SelectedValue = "Grid Layout Actions..."

        Dim s As String = "displayPopupMessage('Grid Settings Successfully Saved.');"
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "runJavaScript", s.ToString(), True)

    End Sub

    ''' <summary>
    ''' Supplies the grid's rows from the ACL of the template held in session, passed as a
    ''' one-element ID array.
    ''' </summary>
    Protected Sub RadGrid1_NeedDataSource(ByVal source As Object, ByVal e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles RadGrid1.NeedDataSource

        Dim ID(0) As String
        ID(0) = Session("PasswordListTemplateID")

        RadGrid1.DataSource = PasswordListTemplate.QueryPasswordListTemplatesACL(ID)

    End Sub

    ''' <summary>
    ''' Keeps only the listed filter operators. The index advances only when an item is kept,
    ''' because RemoveAt shifts the later items down onto the current index.
    ''' </summary>
    Private Sub RadGrid1_Init(ByVal sender As Object, e As EventArgs) Handles RadGrid1.Init

        Dim Menu As GridFilterMenu = RadGrid1.FilterMenu
        Dim i As Integer = 0

        While i < Menu.Items.Count
            If Menu.Items(i).Text = "NoFilter" Or
                        Menu.Items(i).Text = "Contains" Or
                        Menu.Items(i).Text = "DoesNotContain" Or
                        Menu.Items(i).Text = "StartsWith" Or
                        Menu.Items(i).Text = "EndsWith" Or
                        Menu.Items(i).Text = "EqualTo" Or
                        Menu.Items(i).Text = "NotEqualTo" Or
                        Menu.Items(i).Text = "GreaterThan" Or
                        Menu.Items(i).Text = "LessThan" Or
                        Menu.Items(i).Text = "GreaterThanOrEqualTo" Or
                        Menu.Items(i).Text = "LessThanOrEqualTo" Then

                i += 1
            Else
                Menu.Items.RemoveAt(i)
            End If

        End While

    End Sub

    ''' <summary>
    ''' Moves to the page for granting new permissions.
    ''' </summary>
    Protected Sub GrantPermissionsButton_Click(sender As Object, e As EventArgs) Handles GrantPermissionsButton.Click
        Response.Redirect("addpermissions.aspx")
    End Sub

    Protected Sub BackButton_Click(sender As Object, e As EventArgs) Handles BackButton.Click
        Response.Redirect("default.aspx")
    End Sub

    ''' <summary>
    ''' Clears any sorting and grouping and then rebinds, so an AJAX request reloads the grid in its
    ''' plain order.
    ''' </summary>
    Protected Sub RadAjaxManager1_AjaxRequest(sender As Object, e As AjaxRequestEventArgs) Handles RadAjaxManager1.AjaxRequest
        RadGrid1.MasterTableView.SortExpressions.Clear()
        RadGrid1.MasterTableView.GroupByExpressions.Clear()
        RadGrid1.Rebind()
    End Sub

    ''' <summary>
    ''' For each nested view whose Label1 is empty, clears the parent row's expand cell so there is
    ''' nothing to expand.
    ''' </summary>
    Protected Sub RadGrid1_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles RadGrid1.PreRender

        Dim tableView As GridTableView = RadGrid1.MasterTableView
        Dim nestedItems As GridItem() = tableView.GetItems(GridItemType.NestedView)

        For Each nestedItem As GridNestedViewItem In nestedItems
            Dim lbl As Label = CType(nestedItem.FindControl("Label1"), Label)
            If lbl.Text = "" Then
                Dim parentItem As GridDataItem = nestedItem.ParentItem
                Dim cell As TableCell = parentItem("ExpandColumn")
                cell.Controls.Clear()
            End If
        Next

    End Sub

End Class
