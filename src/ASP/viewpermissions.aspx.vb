' Builds, entirely in code, the control tree of a page that shows who holds permissions on a
' password list template. It also adds the page's head, styles and scripts. FrameworkInitialize
' calls BuildControlTree, which calls the Build functions in document order. Each function creates
' a control, stores it in the matching field of the base class when the control has an ID there,
' and appends it through IParserAccessor, so the order of calls is the order of the rendered
' markup. RadGrid1 lists one row per user or security group. Its rows get their icons and text
' from the DataBinding handlers here, and each row carries an actions menu whose item texts must
' match the client script. Expanding a group row shows a nested Repeater that reads members from
' SqlDataSource2 by SecurityGroupID. The constructor fills three shared fields once per
' application domain, and every later instance reuses them in FrameworkInitialize.
Imports System.Collections.Specialized
Imports System.Globalization
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP
    ''' <summary>
    ''' The page type that actually serves requests, layered on the code-behind class it inherits.
    ''' Implementing IRequiresSessionState gives it read and write session access, which
    ''' RenderRadCodeBlock1 relies on when it reads Session("PasswordList").
    ''' </summary>
    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class admin_templates_viewpermissions_aspx
        Inherits Global.admin_templates_viewpermissions
        Implements System.Web.SessionState.IRequiresSessionState

        ''' <summary>
        ''' Shared across every instance in the application domain; it becomes True after the first
        ''' constructor has stored the string resource and the file dependencies, so later
        ''' constructions skip that work.
        ''' </summary>
        Private Shared initialized As Boolean
        ''' <summary>
        ''' The page's string resource, read once and shared. FrameworkInitialize points each
        ''' instance at it so that WriteUTF8ResourceString in RenderSpriteCodeBlock can copy slices
        ''' of it to the output.
        ''' </summary>
        Private Shared stringResource As Object
        ''' <summary>
        ''' The wrapped list of the markup and code-behind files, built once and added to each
        ''' instance in FrameworkInitialize so that the page is tied to those two files.
        ''' </summary>
        Private Shared fileDependencies As Object

        ''' <summary>
        ''' Runs for each request's page instance; the shared setup inside the If happens only for
        ''' the first instance, and the timeout at the end applies to every request.
        ''' </summary>
        Public Sub New()
            ' Set first, because ReadStringResource and the file dependency wrapping below work
            ' relative to this page's virtual path.
            Me.AppRelativeVirtualPath = "~/admin/templates/viewpermissions.aspx"
            If Not initialized Then
                stringResource = Me.ReadStringResource()
                ' VB array bounds are upper bounds, so New String(1) {} has exactly two slots, one
                ' for each file listed below.
                Dim dependencies As String() = New String(1) {}
                dependencies(0) = "~/admin/templates/viewpermissions.aspx"
                dependencies(1) = "~/admin/templates/viewpermissions.aspx.vb"
                fileDependencies = GetWrappedFileDependencies(dependencies)
                ' The flag is set only after both shared values exist, so an instance that sees
                ' True can use stringResource and fileDependencies directly.
                initialized = True
            End If
            ' ScriptTimeout is in seconds and is assigned on every construction, not just the
            ' first, so each request gets this value.
            Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' False means methods such as Page_Load are not hooked up by name; every handler must be
        ''' wired explicitly, as the AddHandler calls in this class do.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Opens the document ahead of Head1; the matching close tags come from
        ''' BuildDocumentEndLiteral, the last child added in BuildControlTree.
        ''' </summary>
        Private Function BuildDocumentStartLiteral() As LiteralControl
            Return New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html>" & vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf)
        End Function

        ''' <summary>
        ''' Inline CSS placed first inside Head1, ahead of the two linked stylesheets, so rules in
        ''' those sheets with equal specificity come later and take precedence.
        ''' </summary>
        Private Function BuildHeadStyleLiteral() As LiteralControl
            Return New LiteralControl(vbCrLf & vbCrLf & "<style type=""text/css"">" & vbCrLf &
                ".loadingImage" & vbCrLf &
                "{" & vbCrLf &
                "    float: left;" & vbCrLf &
                "    padding-top: 5px;" & vbCrLf &
                "    padding-left: 5px;" & vbCrLf &
                "}" & vbCrLf &
                ".style1" & vbCrLf &
                "    {" & vbCrLf &
                "        height: 25px;" & vbCrLf &
                "        width: 25px;" & vbCrLf &
                "    }" & vbCrLf &
                "</style>" & vbCrLf & vbCrLf & "    ")
        End Function

        ''' <summary>
        ''' HtmlLink resolves the app-relative "~" path at render time; rel and type have no typed
        ''' properties, so they are written as raw attributes through IAttributeAccessor.
        ''' </summary>
        Private Function BuildStylesheetLink() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "~/App_Themes/stylesheet-8000.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        ''' <summary>
        ''' Same pattern as BuildStylesheetLink, for the stylesheet that goes with the Metro menu
        ''' skin used by RadMenu1.
        ''' </summary>
        Private Function BuildMenuStylesheetLink() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "~/App_Themes/Menu.Metro.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        ''' <summary>
        ''' These script paths are root-relative, not "~" paths, so they always point at the site
        ''' root whatever the application's virtual directory is. The shared library script loads
        ''' after jQuery.
        ''' </summary>
        Private Function BuildScriptsLiteral() As LiteralControl
            Return New LiteralControl(vbCrLf & "<script type=""text/javascript"" src=""/App_JScript/jquery-1.9.1.min.js""></script>" & vbCrLf &
                "<script type=""text/javascript"" src=""/App_JScript/cs_library-8136.min.js""></script>" & vbCrLf)
        End Function

        ''' <summary>
        ''' Adds an empty title element to the head; no text is assigned here.
        ''' </summary>
        Private Function BuildTitle() As HtmlTitle
            Dim pageTitle As New HtmlTitle()
            Return pageTitle
        End Function

        ''' <summary>
        ''' The Literal is stored in the litHead field so that the code-behind can write extra head
        ''' markup into it by name.
        ''' </summary>
        Private Function BuildLitHead() As Literal
            Dim headLiteral As New Literal()
            litHead = headLiteral
            headLiteral.ID = "litHead"
            Return headLiteral
        End Function

        ''' <summary>
        ''' A code block whose content comes entirely from RenderSpriteCodeBlock. Setting a render
        ''' delegate replaces normal child rendering, and this block has no children.
        ''' </summary>
        Private Function BuildSpriteCodeBlock() As Telerik.Web.UI.RadCodeBlock
            Dim block As New Telerik.Web.UI.RadCodeBlock()
            block.SetRenderMethodDelegate(New RenderMethod(AddressOf RenderSpriteCodeBlock))
            Return block
        End Function

        ''' <summary>
        ''' Writes 349 bytes of the shared string resource from offset 0, then the sprite image URL,
        ''' then 440 bytes from offset 349. The two slices are contiguous, so the URL is spliced in
        ''' exactly where the first slice ends. The URL comes from the RadGrid assembly's embedded
        ''' Metro resources, which keeps it valid wherever the application is mounted.
        ''' </summary>
        Private Sub RenderSpriteCodeBlock(ByVal writer As HtmlTextWriter, ByVal parameterContainer As Control)
            Me.WriteUTF8ResourceString(writer, 0, 349, True)
            writer.Write(Telerik.Web.SkinRegistrar.GetWebResourceUrl(Me.Page, GetType(Telerik.Web.UI.RadGrid), "Telerik.Web.UI.Skins.Metro.Common.radActionsSprite.png"))
            Me.WriteUTF8ResourceString(writer, 349, 440, True)
        End Sub

        ''' <summary>
        ''' Client handler wired to RadMenu1 through OnClientItemClicking. It matches clicked items
        ''' by their exact display text, so changing a Text value in BuildViewAccessItem,
        ''' BuildModifyAccessItem, BuildAdminAccessItem or BuildRemoveAccessItem silently stops the
        ''' matching popup or confirm. For "Remove Access", declining the confirm calls
        ''' set_cancel(true), which stops the click before any postback, so RadMenu1_ItemClick never
        ''' runs for that click. The success popup is shown on the client before the server has
        ''' handled the change.
        ''' </summary>
        Private Function BuildMenuScriptLiteral() As LiteralControl
            Return New LiteralControl(vbCrLf & vbCrLf & "<script type=""text/javascript"" language=""javascript"">" & vbCrLf & vbCrLf &
                "    function onGridMenuClicked(sender, eventArgs) {" & vbCrLf &
                "        var item = eventArgs.get_item();" & vbCrLf & vbCrLf &
                "        // ¿ is used so we can extract multiple values" & vbCrLf &
                "        // Arg(0) = PasswordListACLID " & vbCrLf &
                "        // Arg(1) = SecurityGroupID " & vbCrLf &
                "        // Arg(2) = UserID " & vbCrLf &
                "        // Arg(3) = MemberType" & vbCrLf &
                "        // Arg(4) = SecurityGroupName" & vbCrLf &
                "        // Arg(5) = strAccessExpiresAt" & vbCrLf & vbCrLf &
                "        if (item.get_text() == ""Change Access to 'View'"" || item.get_text() == ""Change Access to 'Modify'"" || item.get_text() == ""Change Access to 'Admin'"") {" & vbCrLf &
                "            displayPopupMessage('Permissions Successfully Changed');" & vbCrLf &
                "        }" & vbCrLf & vbCrLf &
                "        if (item.get_text() == 'Remove Access') {" & vbCrLf &
                "            var proceed = confirm(""Are you sure you want to remove access from the Password List Template?"");" & vbCrLf &
                "            if (!proceed)" & vbCrLf &
                "                eventArgs.set_cancel(true);" & vbCrLf &
                "            else" & vbCrLf &
                "                displayPopupMessage(""Permissions Successfully Removed"");" & vbCrLf &
                "        }" & vbCrLf & vbCrLf &
                "        //if (item.get_text() == ""View Local Security Group Membership"" || item.get_text() == ""View Active Directory Security Group Membership"") {" & vbCrLf &
                "        //    var commandArgs = item.get_value().split(""¿""); //Needed the split within this if statement - wasn't working outside of it " & vbCrLf &
                "        //    var strURL = '/passwords/shared/viewsecuritygroupmembership.aspx?SecurityGroupID=' + commandArgs[1] + '&SecurityGroupName=' + encodeURIComponent(commandArgs[4]) + '&MemberType=' + commandArgs[3]" & vbCrLf &
                "        //    top.openMyRadWindow(strURL, 450, 550);" & vbCrLf &
                "        //}" & vbCrLf &
                "    }" & vbCrLf &
                "</script>" & vbCrLf)
        End Function

        ''' <summary>
        ''' Wraps the menu script in a code block stored in the RadCodeBlock2 field. It is the last
        ''' child of Head1, after the library scripts it may call, such as displayPopupMessage.
        ''' </summary>
        Private Function BuildRadCodeBlock2() As Telerik.Web.UI.RadCodeBlock
            Dim block As New Telerik.Web.UI.RadCodeBlock()
            RadCodeBlock2 = block
            block.ID = "RadCodeBlock2"
            Dim parser As IParserAccessor = block
            parser.AddParsedSubObject(BuildMenuScriptLiteral())
            Return block
        End Function

        ''' <summary>
        ''' Children are added in render order. The inline styles come first, then the two
        ''' stylesheets, the library scripts, the title, litHead, the sprite block and the menu
        ''' script. The menu script follows the library scripts it may call.
        ''' </summary>
        Private Function BuildHead1() As HtmlHead
            Dim head As New HtmlHead("head")
            Head1 = head
            head.ID = "Head1"
            Dim parser As IParserAccessor = head
            parser.AddParsedSubObject(BuildHeadStyleLiteral())
            parser.AddParsedSubObject(BuildStylesheetLink())
            parser.AddParsedSubObject(BuildMenuStylesheetLink())
            parser.AddParsedSubObject(BuildScriptsLiteral())
            parser.AddParsedSubObject(BuildTitle())
            parser.AddParsedSubObject(BuildLitHead())
            parser.AddParsedSubObject(BuildSpriteCodeBlock())
            parser.AddParsedSubObject(BuildRadCodeBlock2())
            Return head
        End Function

        ''' <summary>
        ''' Opens body. The body stays open across the whole form and is closed by
        ''' BuildDocumentEndLiteral.
        ''' </summary>
        Private Function BuildBodyStartLiteral() As LiteralControl
            Return New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    ")
        End Function

        Private Function BuildFormStartLiteral() As LiteralControl
            Return New LiteralControl(vbCrLf & "    ")
        End Function

        ''' <summary>
        ''' A hidden input stored in hdnBtnPostback; it is the first control inside form1, ahead of
        ''' the script manager, and any value written to it on the client is posted back with the
        ''' form.
        ''' </summary>
        Private Function BuildHdnBtnPostback() As HiddenField
            Dim postbackField As New HiddenField()
            hdnBtnPostback = postbackField
            postbackField.ID = "hdnBtnPostback"
            Return postbackField
        End Function

        Private Function BuildScriptManagerSpacer() As LiteralControl
            Return New LiteralControl(vbCrLf & "    ")
        End Function

        ''' <summary>
        ''' Placed ahead of RadAjaxManager1 in form1. The ajax manager depends on a script manager
        ''' existing earlier in the page. AsyncPostBackTimeout is in seconds, so 3600 allows
        ''' asynchronous postbacks to run for an hour.
        ''' </summary>
        Private Function BuildRadScriptManager1() As Telerik.Web.UI.RadScriptManager
            Dim manager As New Telerik.Web.UI.RadScriptManager()
            RadScriptManager1 = manager
            manager.ID = "RadScriptManager1"
            manager.AsyncPostBackTimeout = 3600
            Return manager
        End Function

        Private Function BuildAjaxManagerSpacer() As LiteralControl
            Return New LiteralControl(vbCrLf & "        ")
        End Function

        ''' <summary>
        ''' Target entry for the manager's own requests; Inline render mode wraps RadGrid1 in an
        ''' inline element during ajax updates instead of the default block element.
        ''' </summary>
        Private Function BuildManagerUpdatedGrid() As Telerik.Web.UI.AjaxUpdatedControl
            Dim updated As New Telerik.Web.UI.AjaxUpdatedControl()
            updated.ControlID = "RadGrid1"
            updated.UpdatePanelRenderMode = UpdatePanelRenderMode.Inline
            Return updated
        End Function

        Private Sub BuildManagerUpdatedControls(ByVal controls As Telerik.Web.UI.AjaxUpdatedControlsCollection)
            controls.Add(BuildManagerUpdatedGrid())
        End Sub

        ''' <summary>
        ''' When a request is started by RadAjaxManager1 itself, only RadGrid1 is re-rendered, not
        ''' the whole page.
        ''' </summary>
        Private Function BuildManagerAjaxSetting() As Telerik.Web.UI.AjaxSetting
            Dim setting As New Telerik.Web.UI.AjaxSetting()
            setting.AjaxControlID = "RadAjaxManager1"
            BuildManagerUpdatedControls(setting.UpdatedControls)
            Return setting
        End Function

        Private Function BuildGridUpdatedGrid() As Telerik.Web.UI.AjaxUpdatedControl
            Dim updated As New Telerik.Web.UI.AjaxUpdatedControl()
            updated.ControlID = "RadGrid1"
            Return updated
        End Function

        Private Sub BuildGridUpdatedControls(ByVal controls As Telerik.Web.UI.AjaxUpdatedControlsCollection)
            controls.Add(BuildGridUpdatedGrid())
        End Sub

        ''' <summary>
        ''' Makes the grid's own postbacks (paging, sorting, menu clicks inside rows) partial
        ''' updates that re-render just RadGrid1.
        ''' </summary>
        Private Function BuildGridAjaxSetting() As Telerik.Web.UI.AjaxSetting
            Dim setting As New Telerik.Web.UI.AjaxSetting()
            setting.AjaxControlID = "RadGrid1"
            BuildGridUpdatedControls(setting.UpdatedControls)
            Return setting
        End Function

        Private Function BuildAuditLinkUpdatedGrid() As Telerik.Web.UI.AjaxUpdatedControl
            Dim updated As New Telerik.Web.UI.AjaxUpdatedControl()
            updated.ControlID = "RadGrid1"
            Return updated
        End Function

        Private Sub BuildAuditLinkUpdatedControls(ByVal controls As Telerik.Web.UI.AjaxUpdatedControlsCollection)
            controls.Add(BuildAuditLinkUpdatedGrid())
        End Sub

        ''' <summary>
        ''' Requests raised by the control with ID "AddAuditLink" also refresh only RadGrid1.
        ''' </summary>
        Private Function BuildAuditLinkAjaxSetting() As Telerik.Web.UI.AjaxSetting
            Dim setting As New Telerik.Web.UI.AjaxSetting()
            setting.AjaxControlID = "AddAuditLink"
            BuildAuditLinkUpdatedControls(setting.UpdatedControls)
            Return setting
        End Function

        ''' <summary>
        ''' Three settings, all with RadGrid1 as their only updated control; they differ only in
        ''' which control starts the request.
        ''' </summary>
        Private Sub BuildAjaxSettings(ByVal settings As Telerik.Web.UI.AjaxSettingsCollection)
            settings.Add(BuildManagerAjaxSetting())
            settings.Add(BuildGridAjaxSetting())
            settings.Add(BuildAuditLinkAjaxSetting())
        End Sub

        ''' <summary>
        ''' The manager is stored in RadAjaxManager1. AsyncPostBackTimeout is written as a raw
        ''' attribute string here, while the script manager sets the same name as a typed property.
        ''' </summary>
        Private Function BuildRadAjaxManager1() As Telerik.Web.UI.RadAjaxManager
            Dim manager As New Telerik.Web.UI.RadAjaxManager()
            RadAjaxManager1 = manager
            manager.ApplyStyleSheetSkin(Me)
            manager.ID = "RadAjaxManager1"
            CType(manager, IAttributeAccessor).SetAttribute("AsyncPostBackTimeout", "3600")
            BuildAjaxSettings(manager.AjaxSettings)
            Return manager
        End Function

        ''' <summary>
        ''' Opens outerPageContainer outside MainPanel. It is closed by the last "&lt;/div&gt;" in
        ''' BuildFormEndLiteral, so the tags only balance while both literals stay on opposite sides
        ''' of BuildMainPanel.
        ''' </summary>
        Private Function BuildOuterContainerLiteral() As LiteralControl
            Return New LiteralControl(vbCrLf & "     <div id=""outerPageContainer"" class=""outerPageContainer"">" & vbCrLf & "        ")
        End Function

        ''' <summary>
        ''' Opens innerPageContainer, paddingContainer and the title div. BuildTitleTextLiteral
        ''' closes the title div, and BuildContainersEndLiteral closes the other two together with
        ''' the buttons div, so these literals must be moved together.
        ''' </summary>
        Private Function BuildInnerContainerLiteral() As LiteralControl
            Return New LiteralControl(vbCrLf & "        <div id=""innerPageContainer"" class=""innerPageContainer"" style=""overflow: visible;"">" & vbCrLf &
                "            <div id=""paddingContainer"" class=""paddingContainer"">" & vbCrLf &
                "    <div class=""title"">")
        End Function

        ''' <summary>
        ''' Icon shown at the baseline before the page heading text; the field Image2 gives the
        ''' code-behind access to it.
        ''' </summary>
        Private Function BuildImage2() As Image
            Dim imageControl As New Image()
            Image2 = imageControl
            imageControl.ApplyStyleSheetSkin(Me)
            imageControl.ID = "Image2"
            imageControl.ImageUrl = "~/images/black-user-accounts-16.png"
            imageControl.ImageAlign = ImageAlign.Baseline
            Return imageControl
        End Function

        ''' <summary>
        ''' Closes the title div opened in BuildInnerContainerLiteral, then draws the 320px rule
        ''' under the heading.
        ''' </summary>
        Private Function BuildTitleTextLiteral() As LiteralControl
            Return New LiteralControl("&nbsp;&nbsp;Password List Template Permissions</div> " & vbCrLf &
                "    <div class=""line"" style=""width: 320px;""></div>  " & vbCrLf & vbCrLf & "    ")
        End Function

        Private Function BuildDescriptionLiteral() As LiteralControl
            Return New LiteralControl(vbCrLf & "        The following permissions are used for sharing this Template with multiple users, as well as cloning the permissions for any new Password Lists that are created." & vbCrLf & "    ")
        End Function

        ''' <summary>
        ''' Holds the description text in a code block stored as RadCodeBlock3, inside MainPanel so
        ''' that it is re-rendered with the panel.
        ''' </summary>
        Private Function BuildRadCodeBlock3() As Telerik.Web.UI.RadCodeBlock
            Dim block As New Telerik.Web.UI.RadCodeBlock()
            RadCodeBlock3 = block
            block.ID = "RadCodeBlock3"
            Dim parser As IParserAccessor = block
            parser.AddParsedSubObject(BuildDescriptionLiteral())
            Return block
        End Function

        Private Function BuildNotesSpacerLiteral() As LiteralControl
            Return New LiteralControl(vbCrLf & "    <br /><br />" & vbCrLf & "    ")
        End Function

        ''' <summary>
        ''' The info icon placed right before Note 1; AbsBottom aligns it with the bottom of the
        ''' text line.
        ''' </summary>
        Private Function BuildImage5() As Image
            Dim imageControl As New Image()
            Image5 = imageControl
            imageControl.ApplyStyleSheetSkin(Me)
            imageControl.ID = "Image5"
            imageControl.ImageUrl = "~/images/red-info-16.png"
            imageControl.ImageAlign = ImageAlign.AbsBottom
            Return imageControl
        End Function

        Private Function BuildNote1Literal() As LiteralControl
            Return New LiteralControl("&nbsp;Note 1: Permissions on templates are used for only two things - 1. You can copy permissions to a Password List when adding a Password List, or when editing its details. 2. To give other users access to the template so they can make setting or permission changes.<br />" & vbCrLf & "    ")
        End Function

        ''' <summary>
        ''' The same icon for Note 2, as a separate control with its own ID, so that each note can
        ''' be changed on its own.
        ''' </summary>
        Private Function BuildImage6() As Image
            Dim imageControl As New Image()
            Image6 = imageControl
            imageControl.ApplyStyleSheetSkin(Me)
            imageControl.ID = "Image6"
            imageControl.ImageUrl = "~/images/red-info-16.png"
            imageControl.ImageAlign = ImageAlign.AbsBottom
            Return imageControl
        End Function

        ''' <summary>
        ''' Besides Note 2, this literal opens a full-width table, its row and its first cell.
        ''' BuildLegendCellLiteral closes that cell and opens the second one, and
        ''' BuildTableEndLiteral closes the table.
        ''' </summary>
        Private Function BuildNote2Literal() As LiteralControl
            Return New LiteralControl("&nbsp;Note 2: Permissions in templates have no effect on any Linked Password Lists." & vbCrLf & vbCrLf &
                "    <br /><br />" & vbCrLf &
                "                " & vbCrLf &
                "    <table cellpadding=""0"" cellspacing=""0"" style=""width: 100%;"">" & vbCrLf &
                "    <tr>" & vbCrLf &
                "    <td>" & vbCrLf &
                "        ")
        End Function

        ''' <summary>
        ''' No ImageUrl is set here, so the image only shows a picture once something assigns one
        ''' through the PasswordListImage field.
        ''' </summary>
        Private Function BuildPasswordListImage() As Image
            Dim imageControl As New Image()
            PasswordListImage = imageControl
            imageControl.ApplyStyleSheetSkin(Me)
            imageControl.ID = "PasswordListImage"
            imageControl.ImageAlign = ImageAlign.TextTop
            CType(imageControl, IAttributeAccessor).SetAttribute("style", "margin-bottom: 2px;")
            Return imageControl
        End Function

        ''' <summary>
        ''' The image is the block's only parsed child. Because a render delegate is set, the image
        ''' is drawn only where RenderRadCodeBlock1 explicitly renders it.
        ''' </summary>
        Private Function BuildRadCodeBlock1() As Telerik.Web.UI.RadCodeBlock
            Dim block As New Telerik.Web.UI.RadCodeBlock()
            RadCodeBlock1 = block
            block.ID = "RadCodeBlock1"
            Dim parser As IParserAccessor = block
            parser.AddParsedSubObject(BuildPasswordListImage())
            block.SetRenderMethodDelegate(New RenderMethod(AddressOf RenderRadCodeBlock1))
            Return block
        End Function

        ''' <summary>
        ''' Controls(0) is PasswordListImage, because it is the only child added in
        ''' BuildRadCodeBlock1; adding a child ahead of it would render the wrong control here. The
        ''' list name comes from session state per request and is HTML-encoded, so markup in the
        ''' stored name is shown as text. The ellipsis style on the surrounding div truncates long
        ''' names on one line.
        ''' </summary>
        Private Sub RenderRadCodeBlock1(ByVal writer As HtmlTextWriter, ByVal parameterContainer As Control)
            writer.Write(vbCrLf & "        <div style=""text-overflow:ellipsis; overflow:hidden; white-space:nowrap;"">" & vbCrLf & "            <h3 class=""passwordList"">")
            parameterContainer.Controls(0).RenderControl(writer)
            writer.Write("&nbsp;&nbsp;")
            writer.Write(HttpUtility.HtmlEncode(Session("PasswordList")))
            writer.Write("</h3>" & vbCrLf & "        </div>" & vbCrLf & "        ")
        End Sub

        ''' <summary>
        ''' Closes the heading cell and opens the right-hand legend cell, 460px wide and
        ''' right-aligned, holding the three 12px legend icons that follow.
        ''' </summary>
        Private Function BuildLegendCellLiteral() As LiteralControl
            Return New LiteralControl(vbCrLf & "    </td>" & vbCrLf & "    <td style=""width: 460px; padding-top: 9px; text-align: right;"">" & vbCrLf & "        ")
        End Function

        ''' <summary>
        ''' The user account legend icon, sized to 12x12 pixels to match SecurityGroupImage in the
        ''' grid rows.
        ''' </summary>
        Private Function BuildImage1() As Image
            Dim imageControl As New Image()
            Image1 = imageControl
            imageControl.ApplyStyleSheetSkin(Me)
            imageControl.ID = "Image1"
            imageControl.ImageUrl = "~/images/useraccount.png"
            imageControl.ImageAlign = ImageAlign.TextTop
            imageControl.Height = New Unit(12.0R, UnitType.Pixel)
            imageControl.Width = New Unit(12.0R, UnitType.Pixel)
            Return imageControl
        End Function

        Private Function BuildUserAccountLiteral() As LiteralControl
            Return New LiteralControl(" User Account&nbsp;&nbsp;" & vbCrLf & "        ")
        End Function

        ''' <summary>
        ''' The local group legend icon; it uses the same file as rows whose ADSecurityGroup is not
        ''' "1".
        ''' </summary>
        Private Function BuildImage3() As Image
            Dim imageControl As New Image()
            Image3 = imageControl
            imageControl.ApplyStyleSheetSkin(Me)
            imageControl.ID = "Image3"
            imageControl.ImageUrl = "~/images/securitygroupslocal.png"
            imageControl.ImageAlign = ImageAlign.NotSet
            imageControl.Height = New Unit(12.0R, UnitType.Pixel)
            imageControl.Width = New Unit(12.0R, UnitType.Pixel)
            Return imageControl
        End Function

        Private Function BuildLocalGroupLiteral() As LiteralControl
            Return New LiteralControl(" Local Security Group" & vbCrLf & "        ")
        End Function

        Private Function BuildAdSpacerLiteral() As LiteralControl
            Return New LiteralControl("&nbsp;&nbsp;")
        End Function

        ''' <summary>
        ''' The Active Directory group legend icon; it uses the same file
        ''' SecurityGroupImage_DataBinding picks when ADSecurityGroup is "1".
        ''' </summary>
        Private Function BuildImage4() As Image
            Dim imageControl As New Image()
            Image4 = imageControl
            imageControl.ApplyStyleSheetSkin(Me)
            imageControl.ID = "Image4"
            imageControl.ImageUrl = "~/images/securitygroups.png"
            imageControl.ImageAlign = ImageAlign.NotSet
            imageControl.Height = New Unit(12.0R, UnitType.Pixel)
            imageControl.Width = New Unit(12.0R, UnitType.Pixel)
            Return imageControl
        End Function

        Private Function BuildAdGroupLiteral() As LiteralControl
            Return New LiteralControl(" Active Directory Security Group")
        End Function

        ''' <summary>
        ''' Wraps the spacer, the AD icon and its label in one server span stored in AD_UI1, so this
        ''' part of the legend can be shown or hidden as a single control.
        ''' </summary>
        Private Function BuildAD_UI1() As HtmlGenericControl
            Dim span As New HtmlGenericControl("span")
            AD_UI1 = span
            span.ID = "AD_UI1"
            Dim parser As IParserAccessor = span
            parser.AddParsedSubObject(BuildAdSpacerLiteral())
            parser.AddParsedSubObject(BuildImage4())
            parser.AddParsedSubObject(BuildAdGroupLiteral())
            Return span
        End Function

        ''' <summary>
        ''' Closes the legend cell, row and table opened in BuildNote2Literal; the HTML comment it
        ''' emits is sent to the browser as is.
        ''' </summary>
        Private Function BuildTableEndLiteral() As LiteralControl
            Return New LiteralControl(vbCrLf & "    </td>" & vbCrLf & "    </tr>" & vbCrLf & "    </table>" & vbCrLf &
                "    <!-- HierarchyLoadMode is required as part of MasterTableView so the expand/collapse images show for the Security Groups rows -->" & vbCrLf & "    ")
        End Function

        ''' <summary>
        ''' Controls created inside templates get TemplateControl = Me so that data-binding
        ''' expressions and paths resolve against this page for every grid row.
        ''' </summary>
        Private Function BuildNestedViewStartLiteral() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "        <!-- Don't need to see the following label - it's just there so we can test in the RadGrid1_PreRender method if we need to hide the expansion arrow image if there are no records -->" & vbCrLf & "        ")
            literal.TemplateControl = Me
            Return literal
        End Function

        ''' <summary>
        ''' Invisible, so it never renders, but its Text is still set during data binding and read
        ''' back by ExtractNestedViewValues.
        ''' </summary>
        Private Function BuildLabel1() As Label
            Dim labelControl As New Label()
            labelControl.TemplateControl = Me
            labelControl.ApplyStyleSheetSkin(Me)
            labelControl.ID = "Label1"
            labelControl.Visible = False
            AddHandler labelControl.DataBinding, AddressOf Label1_DataBinding
            Return labelControl
        End Function

        ''' <summary>
        ''' Sets the label to the current data item's SecurityGroupID as a string. The
        ''' Page.GetDataItem check skips the assignment when there is no current data item, which
        ''' leaves Text empty.
        ''' </summary>
        Public Sub Label1_DataBinding(ByVal sender As Object, ByVal e As EventArgs)
            Dim labelControl As Label = CType(sender, Label)
            Dim container As Telerik.Web.UI.GridItem = CType(labelControl.BindingContainer, Telerik.Web.UI.GridItem)
            If Me.Page.GetDataItem() IsNot Nothing Then
                labelControl.Text = Convert.ToString(Me.Eval("SecurityGroupID"), CultureInfo.CurrentCulture)
            End If
        End Sub

        ''' <summary>
        ''' Whitespace only, placed between the hidden label and the repeater in the nested view.
        ''' </summary>
        Private Function BuildNestedViewSpacerLiteral() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "        " & vbCrLf & "        ")
            literal.TemplateControl = Me
            Return literal
        End Function

        ''' <summary>
        ''' Opens the indented member block, 83px from the left, for each repeater item; the closing
        ''' "&lt;/div&gt;" is the last static string in BuildMemberNameLiteral.
        ''' </summary>
        Private Function BuildMemberStartLiteral() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "             " & vbCrLf & "                 <div style=""padding-left: 83px; padding-bottom: 5px;"">" & vbCrLf & "                     ")
            literal.TemplateControl = Me
            Return literal
        End Function

        ''' <summary>
        ''' Every member line shows the user account icon; unlike SecurityGroupImage, the URL is
        ''' fixed and no data binding is involved.
        ''' </summary>
        Private Function BuildSecurityGroupImage2() As Image
            Dim imageControl As New Image()
            imageControl.TemplateControl = Me
            imageControl.ApplyStyleSheetSkin(Me)
            imageControl.ID = "SecurityGroupImage2"
            imageControl.BorderWidth = New Unit(0.0R, UnitType.Pixel)
            imageControl.ImageUrl = "~/images/useraccount.png"
            CType(imageControl, IAttributeAccessor).SetAttribute("Style", "vertical-align: middle; width: 12px; height: 12px;")
            Return imageControl
        End Function

        ''' <summary>
        ''' Four static strings interleave with three bound ones in the order static0, bound0,
        ''' static1, bound1, static2, bound2, static3. For FirstName "A", Surname "B" and UserID
        ''' "u1", the output is "A B (u1)", followed by a line break and the closing div.
        ''' </summary>
        Private Function BuildMemberNameLiteral() As DataBoundLiteralControl
            Dim literal As New DataBoundLiteralControl(4, 3)
            literal.TemplateControl = Me
            literal.SetStaticString(0, vbCrLf & "                     ")
            literal.SetStaticString(1, " " & vbCrLf & "                     ")
            literal.SetStaticString(2, " " & vbCrLf & "                     (")
            literal.SetStaticString(3, ") " & vbCrLf & "                     <br />" & vbCrLf & "                </div>" & vbCrLf & vbCrLf & "          ")
            AddHandler literal.DataBinding, AddressOf MemberNameLiteral_DataBinding
            Return literal
        End Function

        ''' <summary>
        ''' Each value is read from the RepeaterItem's data item and HTML-encoded before it is
        ''' stored. Slot 0 gets FirstName, slot 1 Surname and slot 2 UserID, matching the static
        ''' strings set in BuildMemberNameLiteral.
        ''' </summary>
        Public Sub MemberNameLiteral_DataBinding(ByVal sender As Object, ByVal e As EventArgs)
            Dim literal As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            Dim container As RepeaterItem = CType(literal.BindingContainer, RepeaterItem)
            literal.SetDataBoundString(0, Convert.ToString(HttpUtility.HtmlEncode(DataBinder.Eval(container.DataItem, "FirstName")), CultureInfo.CurrentCulture))
            literal.SetDataBoundString(1, Convert.ToString(HttpUtility.HtmlEncode(DataBinder.Eval(container.DataItem, "Surname")), CultureInfo.CurrentCulture))
            literal.SetDataBoundString(2, Convert.ToString(HttpUtility.HtmlEncode(DataBinder.Eval(container.DataItem, "UserID")), CultureInfo.CurrentCulture))
        End Sub

        ''' <summary>
        ''' Built once per repeater item: the indented div, the user icon, then the bound name text.
        ''' </summary>
        Private Sub BuildRepeaterItemTemplate(ByVal container As Control)
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(BuildMemberStartLiteral())
            parser.AddParsedSubObject(BuildSecurityGroupImage2())
            parser.AddParsedSubObject(BuildMemberNameLiteral())
        End Sub

        Private Function BuildRepeater1() As Repeater
            Dim membersRepeater As New Repeater()
            membersRepeater.TemplateControl = Me
            membersRepeater.ItemTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf BuildRepeaterItemTemplate))
            membersRepeater.ID = "Repeater1"
            membersRepeater.DataSourceID = "SqlDataSource2"
            Return membersRepeater
        End Function

        Private Function BuildNestedViewEndLiteral() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "    ")
            literal.TemplateControl = Me
            Return literal
        End Function

        ''' <summary>
        ''' Content of each row's nested view: the hidden Label1, which carries the group ID,
        ''' followed by the member repeater.
        ''' </summary>
        Private Sub BuildNestedViewTemplate(ByVal container As Control)
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(BuildNestedViewStartLiteral())
            parser.AddParsedSubObject(BuildLabel1())
            parser.AddParsedSubObject(BuildNestedViewSpacerLiteral())
            parser.AddParsedSubObject(BuildRepeater1())
            parser.AddParsedSubObject(BuildNestedViewEndLiteral())
        End Sub

        ''' <summary>
        ''' Registered as the nested view's extract method in BuildMasterTableView. It returns a
        ''' dictionary with one key, SecurityGroupID, holding the hidden label's text. If no control
        ''' named Label1 is found in the container, it returns an empty dictionary instead of
        ''' failing.
        ''' </summary>
        Public Function ExtractNestedViewValues(ByVal container As Control) As IOrderedDictionary
            Dim labelControl As Label = CType(container.FindControl("Label1"), Label)
            Dim values As New OrderedDictionary()
            If labelControl IsNot Nothing Then
                values("SecurityGroupID") = labelControl.Text
            End If
            Return values
        End Function

        ''' <summary>
        ''' Whitespace written before RadMenu1 in each row's actions cell.
        ''' </summary>
        Private Function BuildActionsStartLiteral() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "        ")
            literal.TemplateControl = Me
            Return literal
        End Function

        ''' <summary>
        ''' The Text values of this item and the next two are compared character for character in
        ''' onGridMenuClicked, which shows the success popup for them.
        ''' </summary>
        Private Function BuildViewAccessItem() As Telerik.Web.UI.RadMenuItem
            Dim item As New Telerik.Web.UI.RadMenuItem()
            item.ApplyStyleSheetSkin(Me)
            item.FocusedCssClass = "BaseColor"
            item.Text = "Change Access to 'View'"
            item.ImageUrl = "~/images/black-change-access-16.png"
            CType(item, IAttributeAccessor).SetAttribute("style", "cursor: pointer;")
            Return item
        End Function

        Private Function BuildModifyAccessItem() As Telerik.Web.UI.RadMenuItem
            Dim item As New Telerik.Web.UI.RadMenuItem()
            item.ApplyStyleSheetSkin(Me)
            item.FocusedCssClass = "BaseColor"
            item.Text = "Change Access to 'Modify'"
            item.ImageUrl = "~/images/black-change-access-16.png"
            CType(item, IAttributeAccessor).SetAttribute("style", "cursor: pointer;")
            Return item
        End Function

        Private Function BuildAdminAccessItem() As Telerik.Web.UI.RadMenuItem
            Dim item As New Telerik.Web.UI.RadMenuItem()
            item.ApplyStyleSheetSkin(Me)
            item.FocusedCssClass = "BaseColor"
            item.Text = "Change Access to 'Admin'"
            item.ImageUrl = "~/images/black-change-access-16.png"
            CType(item, IAttributeAccessor).SetAttribute("style", "cursor: pointer;")
            Return item
        End Function

        ''' <summary>
        ''' Its text is not checked in onGridMenuClicked, so clicking it neither shows a popup nor
        ''' asks for confirmation.
        ''' </summary>
        Private Function BuildMobileAccessItem() As Telerik.Web.UI.RadMenuItem
            Dim item As New Telerik.Web.UI.RadMenuItem()
            item.ApplyStyleSheetSkin(Me)
            item.FocusedCssClass = "BaseColor"
            item.Text = "Enable/Disable Mobile Access"
            item.ImageUrl = "~/images/black-mobile-16.png"
            CType(item, IAttributeAccessor).SetAttribute("style", "cursor: pointer;")
            Return item
        End Function

        ''' <summary>
        ''' Starts hidden; Visible must be set to True elsewhere for it to appear in a row's menu.
        ''' </summary>
        Private Function BuildLocalMembershipItem() As Telerik.Web.UI.RadMenuItem
            Dim item As New Telerik.Web.UI.RadMenuItem()
            item.ApplyStyleSheetSkin(Me)
            item.FocusedCssClass = "BaseColor"
            item.Text = "View Local Security Group Membership"
            item.ImageUrl = "~/images/black-membership-16.png"
            item.Visible = False
            CType(item, IAttributeAccessor).SetAttribute("style", "cursor: pointer;")
            Return item
        End Function

        ''' <summary>
        ''' Also starts hidden, like BuildLocalMembershipItem.
        ''' </summary>
        Private Function BuildAdMembershipItem() As Telerik.Web.UI.RadMenuItem
            Dim item As New Telerik.Web.UI.RadMenuItem()
            item.ApplyStyleSheetSkin(Me)
            item.FocusedCssClass = "BaseColor"
            item.Text = "View Active Directory Security Group Membership"
            item.ImageUrl = "~/images/black-membership-16.png"
            item.Visible = False
            CType(item, IAttributeAccessor).SetAttribute("style", "cursor: pointer;")
            Return item
        End Function

        ''' <summary>
        ''' Its text must stay exactly "Remove Access", because onGridMenuClicked asks for
        ''' confirmation only for that text before the postback goes ahead.
        ''' </summary>
        Private Function BuildRemoveAccessItem() As Telerik.Web.UI.RadMenuItem
            Dim item As New Telerik.Web.UI.RadMenuItem()
            item.ApplyStyleSheetSkin(Me)
            item.FocusedCssClass = "BaseColor"
            item.Text = "Remove Access"
            item.ImageUrl = "~/images/black-delete-16.png"
            CType(item, IAttributeAccessor).SetAttribute("style", "cursor: pointer;")
            Return item
        End Function

        ''' <summary>
        ''' The order here is the order the sub-items appear under the root action icon.
        ''' </summary>
        Private Sub BuildActionItems(ByVal items As Telerik.Web.UI.RadMenuItemCollection)
            items.Add(BuildViewAccessItem())
            items.Add(BuildModifyAccessItem())
            items.Add(BuildAdminAccessItem())
            items.Add(BuildMobileAccessItem())
            items.Add(BuildLocalMembershipItem())
            items.Add(BuildAdMembershipItem())
            items.Add(BuildRemoveAccessItem())
        End Sub

        ''' <summary>
        ''' PostBack = False makes clicking the root icon only open its submenu, while the sub-items
        ''' keep the default and post back to RadMenu1_ItemClick. Value "RootMenu" lets server code
        ''' tell the root apart from the sub-items. The group offsets shift the submenu 1px right
        ''' and 2px down from the icon.
        ''' </summary>
        Private Function BuildRootMenuItem() As Telerik.Web.UI.RadMenuItem
            Dim item As New Telerik.Web.UI.RadMenuItem()
            item.ApplyStyleSheetSkin(Me)
            item.GroupSettings.OffsetY = 2
            item.GroupSettings.OffsetX = 1
            item.PostBack = False
            item.Height = New Unit(18.0R, UnitType.Pixel)
            CType(item, IAttributeAccessor).SetAttribute("style", "height: 18px; margin-top: -2px; cursor: pointer;")
            item.ImageUrl = "~/images/action3.png"
            item.HoveredImageUrl = "~/images/action3_hover.png"
            item.ExpandedImageUrl = "~/images/action3_expanded.png"
            item.Value = "RootMenu"
            BuildActionItems(item.Items)
            Return item
        End Function

        Private Sub BuildRootMenuItems(ByVal items As Telerik.Web.UI.RadMenuItemCollection)
            items.Add(BuildRootMenuItem())
        End Sub

        ''' <summary>
        ''' Created once per grid row through the ActionsColumn template, so each row has its own
        ''' RadMenu1 inside that row's naming container. ClickToOpen means the menu opens on click,
        ''' not hover. The transparent colours leave only the root icon visible. onGridMenuClicked
        ''' runs before any postback and can cancel it.
        ''' </summary>
        Private Function BuildRadMenu1() As Telerik.Web.UI.RadMenu
            Dim menu As New Telerik.Web.UI.RadMenu()
            menu.TemplateControl = Me
            menu.ApplyStyleSheetSkin(Me)
            menu.ID = "RadMenu1"
            menu.Skin = "Metro"
            CType(menu, IAttributeAccessor).SetAttribute("style", "padding-left: 15px; z-index: 10;")
            menu.OnClientItemClicking = "onGridMenuClicked"
            menu.BorderColor = System.Drawing.Color.Transparent
            menu.BackColor = System.Drawing.Color.Transparent
            menu.ForeColor = System.Drawing.Color.Transparent
            menu.ClickToOpen = True
            BuildRootMenuItems(menu.Items)
            AddHandler menu.ItemClick, AddressOf RadMenu1_ItemClick
            Return menu
        End Function

        Private Function BuildActionsEndLiteral() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "                    ")
            literal.TemplateControl = Me
            Return literal
        End Function

        ''' <summary>
        ''' Template body for the actions column: the menu between two whitespace literals.
        ''' </summary>
        Private Sub BuildActionsTemplate(ByVal container As Control)
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(BuildActionsStartLiteral())
            parser.AddParsedSubObject(BuildRadMenu1())
            parser.AddParsedSubObject(BuildActionsEndLiteral())
        End Sub

        ''' <summary>
        ''' A 60px column with filtering disabled. Its ItemTemplate builds one RadMenu1 per row; the
        ''' null extract method means it contributes no values to two-way binding.
        ''' </summary>
        Private Function BuildActionsColumn() As Telerik.Web.UI.GridTemplateColumn
            Dim column As New Telerik.Web.UI.GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildActionsTemplate), Nothing)
            column.UniqueName = "ActionsColumn"
            column.HeaderText = "Actions"
            column.AllowFiltering = False
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.Width = New Unit(60.0R, UnitType.Pixel)
            Return column
        End Function

        Private Function BuildUserGroupStartLiteral() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "            ")
            literal.TemplateControl = Me
            Return literal
        End Function

        ''' <summary>
        ''' The URL is left empty here and filled in per row by SecurityGroupImage_DataBinding.
        ''' </summary>
        Private Function BuildSecurityGroupImage() As Image
            Dim imageControl As New Image()
            imageControl.TemplateControl = Me
            imageControl.ApplyStyleSheetSkin(Me)
            imageControl.ID = "SecurityGroupImage"
            imageControl.BorderWidth = New Unit(0.0R, UnitType.Pixel)
            CType(imageControl, IAttributeAccessor).SetAttribute("Style", "vertical-align: middle; width: 12px; height: 12px;")
            AddHandler imageControl.DataBinding, AddressOf SecurityGroupImage_DataBinding
            Return imageControl
        End Function

        ''' <summary>
        ''' IIf evaluates every argument before choosing, so ADSecurityGroup is read for user rows
        ''' too and must exist on every data item. A non-empty SecurityGroupID picks a group icon:
        ''' the AD icon when ADSecurityGroup equals "1", the local one otherwise. An empty ID, which
        ''' includes a database null since DBNull.ToString() returns "", picks the user icon. For
        ''' example, SecurityGroupID "12" with ADSecurityGroup "0" gives securitygroupslocal.png.
        ''' </summary>
        Public Sub SecurityGroupImage_DataBinding(ByVal sender As Object, ByVal e As EventArgs)
            Dim imageControl As Image = CType(sender, Image)
            Dim container As Telerik.Web.UI.GridItem = CType(imageControl.BindingContainer, Telerik.Web.UI.GridItem)
            imageControl.ImageUrl = Convert.ToString(IIf(DataBinder.Eval(container.DataItem, "SecurityGroupID").ToString() <> "", IIf(DataBinder.Eval(container.DataItem, "ADSecurityGroup") = "1", "~/images/securitygroups.png", "~/images/securitygroupslocal.png"), "~/images/useraccount.png"), CultureInfo.CurrentCulture)
        End Sub

        ''' <summary>
        ''' One bound slot between two static whitespace strings; UserGroupNameLiteral_DataBinding
        ''' fills slot 0.
        ''' </summary>
        Private Function BuildUserGroupNameLiteral() As DataBoundLiteralControl
            Dim literal As New DataBoundLiteralControl(2, 1)
            literal.TemplateControl = Me
            literal.SetStaticString(0, vbCrLf & "            ")
            literal.SetStaticString(1, vbCrLf & "            ")
            AddHandler literal.DataBinding, AddressOf UserGroupNameLiteral_DataBinding
            Return literal
        End Function

        ''' <summary>
        ''' If the encoded UserSecurityGroup is empty, the cell gets "&amp;nbsp;" so it keeps its
        ''' height; otherwise it gets the encoded name, read again through Me.Eval. IIf builds both
        ''' branches first, so Me.Eval runs even when the value is empty.
        ''' </summary>
        Public Sub UserGroupNameLiteral_DataBinding(ByVal sender As Object, ByVal e As EventArgs)
            Dim literal As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            Dim container As Telerik.Web.UI.GridItem = CType(literal.BindingContainer, Telerik.Web.UI.GridItem)
            literal.SetDataBoundString(0, Convert.ToString(IIf(HttpUtility.HtmlEncode(DataBinder.Eval(container.DataItem, "UserSecurityGroup").ToString()) = "", "&nbsp;", HttpUtility.HtmlEncode(Me.Eval("UserSecurityGroup").ToString())), CultureInfo.CurrentCulture))
        End Sub

        Private Sub BuildUserGroupTemplate(ByVal container As Control)
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(BuildUserGroupStartLiteral())
            parser.AddParsedSubObject(BuildSecurityGroupImage())
            parser.AddParsedSubObject(BuildUserGroupNameLiteral())
        End Sub

        ''' <summary>
        ''' DataField and SortExpression both name UserSecurityGroup, so sorting this column orders
        ''' rows by that field even though the cell content comes from a template.
        ''' </summary>
        Private Function BuildUserGroupColumn() As Telerik.Web.UI.GridTemplateColumn
            Dim column As New Telerik.Web.UI.GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildUserGroupTemplate), Nothing)
            column.UniqueName = "UserSecurityGroup"
            column.DataField = "UserSecurityGroup"
            column.SortExpression = "UserSecurityGroup"
            column.HeaderText = "User or Security Group"
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return column
        End Function

        ''' <summary>
        ''' The URL is set per row by ViewPermissionsImage_DataBinding.
        ''' </summary>
        Private Function BuildViewPermissionsImage() As Image
            Dim imageControl As New Image()
            imageControl.TemplateControl = Me
            imageControl.ApplyStyleSheetSkin(Me)
            imageControl.ID = "ViewPermissionsImage"
            imageControl.BorderWidth = New Unit(0.0R, UnitType.Pixel)
            CType(imageControl, IAttributeAccessor).SetAttribute("Style", "vertical-align: middle;")
            AddHandler imageControl.DataBinding, AddressOf ViewPermissionsImage_DataBinding
            Return imageControl
        End Function

        ''' <summary>
        ''' A tick for "V", a spacer for anything else. The View, Modify and Admin columns all read
        ''' the same Permissions value, each looking for its own letter, so a row with "V", "M" or
        ''' "A" shows exactly one tick and any other value shows none. The tick path is
        ''' root-relative, while the spacer path is resolved from "~".
        ''' </summary>
        Public Sub ViewPermissionsImage_DataBinding(ByVal sender As Object, ByVal e As EventArgs)
            Dim imageControl As Image = CType(sender, Image)
            Dim container As Telerik.Web.UI.GridItem = CType(imageControl.BindingContainer, Telerik.Web.UI.GridItem)
            imageControl.ImageUrl = Convert.ToString(IIf(DataBinder.Eval(container.DataItem, "Permissions") = "V", "/images/yes.png", "~/images/spacer.gif"), CultureInfo.CurrentCulture)
        End Sub

        Private Sub BuildViewPermissionsTemplate(ByVal container As Control)
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(BuildViewPermissionsImage())
        End Sub

        Private Sub BuildViewPermissionsItemStyle(ByVal style As TableItemStyle)
        End Sub

        ''' <summary>
        ''' Sorting this column sorts by Permissions, the same sort expression as the Modify and
        ''' Admin columns. Reorderable is False, so users cannot drag it to another position.
        ''' </summary>
        Private Function BuildViewPermissionsColumn() As Telerik.Web.UI.GridTemplateColumn
            Dim column As New Telerik.Web.UI.GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildViewPermissionsTemplate), Nothing)
            column.DataField = "Permissions"
            column.UniqueName = "ViewPermissions"
            column.SortExpression = "Permissions"
            column.HeaderText = "View"
            column.HeaderTooltip = "Read only access to the Template"
            column.DataType = GetType(String)
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Center
            column.HeaderStyle.Width = New Unit(80.0R, UnitType.Pixel)
            column.Reorderable = False
            BuildViewPermissionsItemStyle(column.ItemStyle)
            Return column
        End Function

        Private Function BuildModifyPermissionsImage() As Image
            Dim imageControl As New Image()
            imageControl.TemplateControl = Me
            imageControl.ApplyStyleSheetSkin(Me)
            imageControl.ID = "ModifyPermissionsImage"
            imageControl.BorderWidth = New Unit(0.0R, UnitType.Pixel)
            CType(imageControl, IAttributeAccessor).SetAttribute("Style", "vertical-align: middle;")
            AddHandler imageControl.DataBinding, AddressOf ModifyPermissionsImage_DataBinding
            Return imageControl
        End Function

        ''' <summary>
        ''' Same rule as ViewPermissionsImage_DataBinding, matching the letter "M".
        ''' </summary>
        Public Sub ModifyPermissionsImage_DataBinding(ByVal sender As Object, ByVal e As EventArgs)
            Dim imageControl As Image = CType(sender, Image)
            Dim container As Telerik.Web.UI.GridItem = CType(imageControl.BindingContainer, Telerik.Web.UI.GridItem)
            imageControl.ImageUrl = Convert.ToString(IIf(DataBinder.Eval(container.DataItem, "Permissions") = "M", "/images/yes.png", "~/images/spacer.gif"), CultureInfo.CurrentCulture)
        End Sub

        Private Sub BuildModifyPermissionsTemplate(ByVal container As Control)
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(BuildModifyPermissionsImage())
        End Sub

        Private Sub BuildModifyPermissionsItemStyle(ByVal style As TableItemStyle)
        End Sub

        ''' <summary>
        ''' Shares DataField and SortExpression Permissions with the View and Admin columns; it is
        ''' 5px wider than they are.
        ''' </summary>
        Private Function BuildModifyPermissionsColumn() As Telerik.Web.UI.GridTemplateColumn
            Dim column As New Telerik.Web.UI.GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildModifyPermissionsTemplate), Nothing)
            column.DataField = "Permissions"
            column.UniqueName = "ModifyPermissions"
            column.SortExpression = "Permissions"
            column.HeaderText = "Modify"
            column.HeaderTooltip = "Modify Template, but not delete"
            column.DataType = GetType(String)
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Center
            column.HeaderStyle.Width = New Unit(85.0R, UnitType.Pixel)
            column.Reorderable = False
            BuildModifyPermissionsItemStyle(column.ItemStyle)
            Return column
        End Function

        Private Function BuildAdminPermissionsImage() As Image
            Dim imageControl As New Image()
            imageControl.TemplateControl = Me
            imageControl.ApplyStyleSheetSkin(Me)
            imageControl.ID = "AdminPermissionsImage"
            imageControl.BorderWidth = New Unit(0.0R, UnitType.Pixel)
            CType(imageControl, IAttributeAccessor).SetAttribute("Style", "vertical-align: middle;")
            AddHandler imageControl.DataBinding, AddressOf AdminPermissionsImage_DataBinding
            Return imageControl
        End Function

        ''' <summary>
        ''' Same rule as ViewPermissionsImage_DataBinding, matching the letter "A".
        ''' </summary>
        Public Sub AdminPermissionsImage_DataBinding(ByVal sender As Object, ByVal e As EventArgs)
            Dim imageControl As Image = CType(sender, Image)
            Dim container As Telerik.Web.UI.GridItem = CType(imageControl.BindingContainer, Telerik.Web.UI.GridItem)
            imageControl.ImageUrl = Convert.ToString(IIf(DataBinder.Eval(container.DataItem, "Permissions") = "A", "/images/yes.png", "~/images/spacer.gif"), CultureInfo.CurrentCulture)
        End Sub

        Private Sub BuildAdminPermissionsTemplate(ByVal container As Control)
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(BuildAdminPermissionsImage())
        End Sub

        Private Sub BuildAdminPermissionsItemStyle(ByVal style As TableItemStyle)
        End Sub

        ''' <summary>
        ''' Third column driven by Permissions; only its letter test in
        ''' AdminPermissionsImage_DataBinding differs.
        ''' </summary>
        Private Function BuildAdminPermissionsColumn() As Telerik.Web.UI.GridTemplateColumn
            Dim column As New Telerik.Web.UI.GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildAdminPermissionsTemplate), Nothing)
            column.DataField = "Permissions"
            column.UniqueName = "AdminPermissions"
            column.SortExpression = "Permissions"
            column.HeaderText = "Admin"
            column.HeaderTooltip = "Administer all aspects for the Template"
            column.DataType = GetType(String)
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Center
            column.HeaderStyle.Width = New Unit(80.0R, UnitType.Pixel)
            column.Reorderable = False
            BuildAdminPermissionsItemStyle(column.ItemStyle)
            Return column
        End Function

        Private Function BuildMobileAccessImage() As Image
            Dim imageControl As New Image()
            imageControl.TemplateControl = Me
            imageControl.ApplyStyleSheetSkin(Me)
            imageControl.ID = "MobileAccessImage"
            imageControl.BorderWidth = New Unit(0.0R, UnitType.Pixel)
            CType(imageControl, IAttributeAccessor).SetAttribute("Style", "vertical-align: middle;")
            AddHandler imageControl.DataBinding, AddressOf MobileAccessImage_DataBinding
            Return imageControl
        End Function

        ''' <summary>
        ''' Shows the tick when MobileAccess compares equal to "True" under VB's loose Object
        ''' comparison, and the spacer otherwise.
        ''' </summary>
        Public Sub MobileAccessImage_DataBinding(ByVal sender As Object, ByVal e As EventArgs)
            Dim imageControl As Image = CType(sender, Image)
            Dim container As Telerik.Web.UI.GridItem = CType(imageControl.BindingContainer, Telerik.Web.UI.GridItem)
            imageControl.ImageUrl = Convert.ToString(IIf(DataBinder.Eval(container.DataItem, "MobileAccess") = "True", "/images/yes.png", "~/images/spacer.gif"), CultureInfo.CurrentCulture)
        End Sub

        Private Sub BuildMobileAccessTemplate(ByVal container As Control)
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(BuildMobileAccessImage())
        End Sub

        Private Sub BuildMobileAccessItemStyle(ByVal style As TableItemStyle)
        End Sub

        ''' <summary>
        ''' Reads MobileAccess, which is also one of the data keys stored per row, so handlers can
        ''' read the current value without another query.
        ''' </summary>
        Private Function BuildMobileAccessColumn() As Telerik.Web.UI.GridTemplateColumn
            Dim column As New Telerik.Web.UI.GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildMobileAccessTemplate), Nothing)
            column.DataField = "MobileAccess"
            column.UniqueName = "MobileAccess"
            column.SortExpression = "MobileAccess"
            column.HeaderText = "Mobile Access"
            column.HeaderTooltip = "Indicates whether Mobile Access is allowed for this permission"
            column.DataType = GetType(String)
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Center
            column.HeaderStyle.Width = New Unit(110.0R, UnitType.Pixel)
            column.Reorderable = False
            BuildMobileAccessItemStyle(column.ItemStyle)
            Return column
        End Function

        ''' <summary>
        ''' Column order here is the left-to-right order in the grid, with actions first.
        ''' </summary>
        Private Sub BuildColumns(ByVal columns As Telerik.Web.UI.GridColumnCollection)
            columns.Add(BuildActionsColumn())
            columns.Add(BuildUserGroupColumn())
            columns.Add(BuildViewPermissionsColumn())
            columns.Add(BuildModifyPermissionsColumn())
            columns.Add(BuildAdminPermissionsColumn())
            columns.Add(BuildMobileAccessColumn())
        End Sub

        Private Function BuildRelationFields() As Telerik.Web.UI.GridRelationFields
            Dim fields As New Telerik.Web.UI.GridRelationFields()
            fields.DetailKeyField = "SecurityGroupID"
            fields.MasterKeyField = "SecurityGroupID"
            Return fields
        End Function

        Private Sub BuildParentTableRelation(ByVal relation As Telerik.Web.UI.GridTableViewRelation)
            relation.Add(BuildRelationFields())
        End Sub

        ''' <summary>
        ''' The nested view and Repeater1 both use SqlDataSource2; the relation set here supplies
        ''' the parent row's key for the detail lookup.
        ''' </summary>
        Private Sub BuildNestedViewSettings(ByVal settings As Telerik.Web.UI.GridNestedViewSettings)
            settings.DataSourceID = "SqlDataSource2"
            BuildParentTableRelation(settings.ParentTableRelation)
        End Sub

        ''' <summary>
        ''' The nested view template gets both a build method and ExtractNestedViewValues, so the
        ''' grid can read SecurityGroupID back from it. DataKeyNames keeps these eight fields per
        ''' row for server handlers, and ClientDataKeyNames exposes the same eight fields to client
        ''' script. With HierarchyLoadMode set to Client, every nested view is rendered up front and
        ''' expands and collapses in the browser without a postback. The HTML comment in
        ''' BuildTableEndLiteral says the expand/collapse images for group rows depend on this
        ''' setting.
        ''' </summary>
        Private Sub BuildMasterTableView(ByVal tableView As Telerik.Web.UI.GridTableView)
            tableView.NestedViewTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildNestedViewTemplate), New ExtractTemplateValuesMethod(AddressOf ExtractNestedViewValues))
            tableView.DataKeyNames = New String() {"PasswordListTemplateACLID", "Permissions", "SecurityGroupID", "ADSecurityGroup", "UserID", "UserSecurityGroup", "MobileAccess", "SiteID"}
            tableView.ClientDataKeyNames = New String() {"PasswordListTemplateACLID", "Permissions", "SecurityGroupID", "ADSecurityGroup", "UserID", "UserSecurityGroup", "MobileAccess", "SiteID"}
            tableView.HierarchyLoadMode = Telerik.Web.UI.GridChildLoadMode.Client
            BuildColumns(tableView.Columns)
            BuildNestedViewSettings(tableView.NestedViewSettings)
        End Sub

        ''' <summary>
        ''' Makes grouping and filtering text comparisons case-insensitive.
        ''' </summary>
        Private Sub BuildGroupingSettings(ByVal settings As Telerik.Web.UI.GridGroupingSettings)
            settings.CaseSensitive = False
        End Sub

        ''' <summary>
        ''' Rows cannot be selected by clicking; the actions menu is the only row interaction.
        ''' </summary>
        Private Sub BuildSelecting(ByVal selecting As Telerik.Web.UI.GridSelecting)
            selecting.AllowRowSelect = False
        End Sub

        ''' <summary>
        ''' Users may resize columns and auto-fit them, but rows keep a fixed height. Resizing a
        ''' column does not resize the whole grid, and the grid updates only when the drag ends, not
        ''' live.
        ''' </summary>
        Private Sub BuildResizing(ByVal resizing As Telerik.Web.UI.GridResizing)
            resizing.AllowResizeToFit = True
            resizing.AllowColumnResize = True
            resizing.AllowRowResize = False
            resizing.ResizeGridOnColumnResize = False
            resizing.ClipCellContentOnResize = False
            resizing.EnableRealTimeResize = False
        End Sub

        ''' <summary>
        ''' Column drag-reordering is off for the whole grid, on top of Reorderable = False on each
        ''' permission column; row hover highlighting is on.
        ''' </summary>
        Private Sub BuildClientSettings(ByVal settings As Telerik.Web.UI.GridClientSettings)
            settings.AllowColumnsReorder = False
            settings.EnableRowHoverStyle = True
            BuildSelecting(settings.Selecting)
            BuildResizing(settings.Resizing)
        End Sub

        ''' <summary>
        ''' Duration is in milliseconds, so the filter menu closes over 200 ms with an OutQuint
        ''' easing.
        ''' </summary>
        Private Sub BuildCollapseAnimation(ByVal animation As Telerik.Web.UI.AnimationSettings)
            animation.Type = Telerik.Web.UI.AnimationType.OutQuint
            animation.Duration = 200
        End Sub

        Private Sub BuildFilterMenu(ByVal filterMenu As Telerik.Web.UI.GridFilterMenu)
            filterMenu.Skin = "Metro"
            filterMenu.EnableTheming = True
            BuildCollapseAnimation(filterMenu.CollapseAnimation)
        End Sub

        ''' <summary>
        ''' Stored in RadGrid1, the ID every AjaxSetting updates. Paging shows 10 rows, the same
        ''' count as the "Reset to 10 Records" combo item. AutoGenerateColumns is False, so only the
        ''' six columns from BuildColumns appear. Unlike Repeater1 and the nested view, the grid
        ''' gets no DataSourceID here. AllowColumnResize is written as a raw attribute, while the
        ''' typed resize settings are set in BuildResizing.
        ''' </summary>
        Private Function BuildRadGrid1() As Telerik.Web.UI.RadGrid
            Dim grid As New Telerik.Web.UI.RadGrid()
            RadGrid1 = grid
            grid.ApplyStyleSheetSkin(Me)
            grid.ID = "RadGrid1"
            grid.AllowPaging = True
            grid.AllowSorting = True
            grid.Skin = "Metro"
            grid.AutoGenerateColumns = False
            CType(grid, IAttributeAccessor).SetAttribute("AllowColumnResize", "True")
            grid.ShowStatusBar = True
            grid.EnableLinqExpressions = False
            grid.PageSize = 10
            grid.PagerStyle.Mode = Telerik.Web.UI.GridPagerMode.NextPrevAndNumeric
            BuildMasterTableView(grid.MasterTableView)
            BuildGroupingSettings(grid.GroupingSettings)
            BuildClientSettings(grid.ClientSettings)
            BuildFilterMenu(grid.FilterMenu)
            Return grid
        End Function

        Private Function BuildGridEndLiteral() As LiteralControl
            Return New LiteralControl(vbCrLf & " ")
        End Function

        ''' <summary>
        ''' No type or default value is set, so the parameter has no value until one is assigned to
        ''' it, as for a nested view through the relation in BuildParentTableRelation.
        ''' </summary>
        Private Function BuildSecurityGroupIdParameter() As Parameter
            Dim groupParameter As New Parameter()
            groupParameter.Name = "SecurityGroupID"
            Return groupParameter
        End Function

        Private Sub BuildSelectParameters(ByVal parameters As ParameterCollection)
            parameters.Add(BuildSecurityGroupIdParameter())
        End Sub

        Private Function BuildSqlDataSource2() As SqlDataSource
            Dim source As New SqlDataSource()
            SqlDataSource2 = source
            source.ID = "SqlDataSource2"
            source.ProviderName = "System.Data.SqlClient"
            source.SelectCommand = "SELECT SecurityGroupsMembership.SecurityGroupID, UserAccounts.UserID, UserAccounts.FirstName, UserAccounts.Surname FROM [UserAccounts] INNER JOIN [SecurityGroupsMembership] on SecurityGroupsMembership.UserID = UserAccounts.UserID WHERE SecurityGroupID=@SecurityGroupID ORDER BY FirstName, Surname"
            BuildSelectParameters(source.SelectParameters)
            source.ConnectionString = Convert.ToString(System.Web.Compilation.ConnectionStringsExpressionBuilder.GetConnectionString("PasswordstateConnectionString"), CultureInfo.CurrentCulture)
            Return source
        End Function

        ''' <summary>
        ''' Opens the buttons div under the grid; BuildContainersEndLiteral closes it as the first
        ''' of its three "&lt;/div&gt;" tags.
        ''' </summary>
        Private Function BuildButtonsStartLiteral() As LiteralControl
            Return New LiteralControl(vbCrLf & "<div style=""margin-top: 8px;"">" & vbCrLf & "    ")
        End Function

        Private Function BuildBackButtonText() As LiteralControl
            Return New LiteralControl("Return to Templates Page")
        End Function

        ''' <summary>
        ''' CausesValidation is False, so clicking it posts back without running any page
        ''' validators.
        ''' </summary>
        Private Function BuildBackButton() As LinkButton
            Dim button As New LinkButton()
            BackButton = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "BackButton"
            button.CssClass = "stLink"
            button.CausesValidation = False
            Dim parser As IParserAccessor = button
            parser.AddParsedSubObject(BuildBackButtonText())
            Return button
        End Function

        Private Function BuildBackSeparatorLiteral() As LiteralControl
            Return New LiteralControl("&nbsp;|&nbsp;" & vbCrLf & "    ")
        End Function

        Private Function BuildGrantButtonText() As LiteralControl
            Return New LiteralControl("Grant New Permissions")
        End Function

        ''' <summary>
        ''' Also skips validation; the tooltip explains the link, since its text alone is short.
        ''' </summary>
        Private Function BuildGrantPermissionsButton() As LinkButton
            Dim button As New LinkButton()
            GrantPermissionsButton = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "GrantPermissionsButton"
            button.CssClass = "stLink"
            button.CausesValidation = False
            button.ToolTip = "Click to grant additional permissions"
            Dim parser As IParserAccessor = button
            parser.AddParsedSubObject(BuildGrantButtonText())
            Return button
        End Function

        Private Function BuildGrantSeparatorLiteral() As LiteralControl
            Return New LiteralControl("&nbsp;|&nbsp;" & vbCrLf & "    ")
        End Function

        Private Function BuildGridActionsStartLiteral() As LiteralControl
            Return New LiteralControl(vbCrLf & "        ")
        End Function

        ''' <summary>
        ''' The first item has no Value and is shown in italics as a prompt; it is not an action of
        ''' its own.
        ''' </summary>
        Private Function BuildLayoutActionsItem() As Telerik.Web.UI.RadComboBoxItem
            Dim item As New Telerik.Web.UI.RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Grid Layout Actions..."
            item.Font.Italic = True
            Return item
        End Function

        ''' <summary>
        ''' Value "Save" stands apart from the numeric values of the items below, so a handler can
        ''' tell saving from resizing the page.
        ''' </summary>
        Private Function BuildSaveLayoutItem() As Telerik.Web.UI.RadComboBoxItem
            Dim item As New Telerik.Web.UI.RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Save Grid Layout"
            item.Value = "Save"
            item.ImageUrl = "/images/black-save-16.png"
            Return item
        End Function

        Private Function BuildReset10Item() As Telerik.Web.UI.RadComboBoxItem
            Dim item As New Telerik.Web.UI.RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Reset to 10 Records"
            item.Value = "10"
            item.ImageUrl = "/images/black-bars-10-16.png"
            Return item
        End Function

        Private Function BuildReset20Item() As Telerik.Web.UI.RadComboBoxItem
            Dim item As New Telerik.Web.UI.RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Reset to 20 Records"
            item.Value = "20"
            item.ImageUrl = "/images/black-bars-20-16.png"
            Return item
        End Function

        Private Function BuildReset30Item() As Telerik.Web.UI.RadComboBoxItem
            Dim item As New Telerik.Web.UI.RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Reset to 30 Records"
            item.Value = "30"
            item.ImageUrl = "/images/black-bars-30-16.png"
            Return item
        End Function

        Private Function BuildReset40Item() As Telerik.Web.UI.RadComboBoxItem
            Dim item As New Telerik.Web.UI.RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Reset to 40 Records"
            item.Value = "40"
            item.ImageUrl = "/images/black-bars-40-16.png"
            Return item
        End Function

        Private Function BuildReset50Item() As Telerik.Web.UI.RadComboBoxItem
            Dim item As New Telerik.Web.UI.RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Reset to 50 Records"
            item.Value = "50"
            item.ImageUrl = "/images/black-bars-50-16.png"
            Return item
        End Function

        ''' <summary>
        ''' Value "0" goes with the text "Reset to All Records", while the other reset items carry
        ''' their row counts ("10" to "50") as their values.
        ''' </summary>
        Private Function BuildResetAllItem() As Telerik.Web.UI.RadComboBoxItem
            Dim item As New Telerik.Web.UI.RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Reset to All Records"
            item.Value = "0"
            item.ImageUrl = "/images/black-bars-all-16.png"
            Return item
        End Function

        ''' <summary>
        ''' The order here is the order shown in the drop-down, with the prompt item first.
        ''' </summary>
        Private Sub BuildComboItems(ByVal items As Telerik.Web.UI.RadComboBoxItemCollection)
            items.Add(BuildLayoutActionsItem())
            items.Add(BuildSaveLayoutItem())
            items.Add(BuildReset10Item())
            items.Add(BuildReset20Item())
            items.Add(BuildReset30Item())
            items.Add(BuildReset40Item())
            items.Add(BuildReset50Item())
            items.Add(BuildResetAllItem())
        End Sub

        ''' <summary>
        ''' AutoPostBack makes every selection post back right away. The client function
        ''' GridActionsIndexChanging, registered by name, runs before the selection changes and can
        ''' stop it.
        ''' </summary>
        Private Function BuildGridActionsComboBox() As Telerik.Web.UI.RadComboBox
            Dim combo As New Telerik.Web.UI.RadComboBox()
            GridActionsComboBox = combo
            combo.ApplyStyleSheetSkin(Me)
            combo.ID = "GridActionsComboBox"
            combo.Skin = "Metro"
            combo.Width = New Unit(160.0R, UnitType.Pixel)
            combo.AutoPostBack = True
            combo.OnClientSelectedIndexChanging = "GridActionsIndexChanging"
            BuildComboItems(combo.Items)
            Return combo
        End Function

        Private Function BuildGridActionsEndLiteral() As LiteralControl
            Return New LiteralControl(vbCrLf & "    ")
        End Function

        ''' <summary>
        ''' A server div stored in GridActions and displayed inline, so the combo box sits on the
        ''' same line as the two links.
        ''' </summary>
        Private Function BuildGridActions() As HtmlGenericControl
            Dim div As New HtmlGenericControl("div")
            GridActions = div
            div.ID = "GridActions"
            CType(div, IAttributeAccessor).SetAttribute("style", "display:inline;")
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(BuildGridActionsStartLiteral())
            parser.AddParsedSubObject(BuildGridActionsComboBox())
            parser.AddParsedSubObject(BuildGridActionsEndLiteral())
            Return div
        End Function

        ''' <summary>
        ''' Closes the buttons div, paddingContainer and innerPageContainer, in that order.
        ''' </summary>
        Private Function BuildContainersEndLiteral() As LiteralControl
            Return New LiteralControl(vbCrLf & "</div>" & vbCrLf & "            " & vbCrLf & "</div>" & vbCrLf & "            </div>" & vbCrLf & "        ")
        End Function

        ''' <summary>
        ''' Everything between the title and the buttons lives inside this ajax panel, so an ajax
        ''' update of MainPanel re-renders all of it. The SqlDataSource2 control renders nothing but
        ''' must be in the tree for Repeater1 to find it by ID.
        ''' </summary>
        Private Function BuildMainPanel() As Telerik.Web.UI.RadAjaxPanel
            Dim panel As New Telerik.Web.UI.RadAjaxPanel()
            MainPanel = panel
            panel.ApplyStyleSheetSkin(Me)
            panel.ID = "MainPanel"
            panel.Width = New Unit(100.0R, UnitType.Percentage)
            panel.Height = New Unit(100.0R, UnitType.Percentage)
            panel.CssClass = "mainPanel"
            Dim parser As IParserAccessor = panel
            parser.AddParsedSubObject(BuildInnerContainerLiteral())
            parser.AddParsedSubObject(BuildImage2())
            parser.AddParsedSubObject(BuildTitleTextLiteral())
            parser.AddParsedSubObject(BuildRadCodeBlock3())
            parser.AddParsedSubObject(BuildNotesSpacerLiteral())
            parser.AddParsedSubObject(BuildImage5())
            parser.AddParsedSubObject(BuildNote1Literal())
            parser.AddParsedSubObject(BuildImage6())
            parser.AddParsedSubObject(BuildNote2Literal())
            parser.AddParsedSubObject(BuildRadCodeBlock1())
            parser.AddParsedSubObject(BuildLegendCellLiteral())
            parser.AddParsedSubObject(BuildImage1())
            parser.AddParsedSubObject(BuildUserAccountLiteral())
            parser.AddParsedSubObject(BuildImage3())
            parser.AddParsedSubObject(BuildLocalGroupLiteral())
            parser.AddParsedSubObject(BuildAD_UI1())
            parser.AddParsedSubObject(BuildTableEndLiteral())
            parser.AddParsedSubObject(BuildRadGrid1())
            parser.AddParsedSubObject(BuildGridEndLiteral())
            parser.AddParsedSubObject(BuildSqlDataSource2())
            parser.AddParsedSubObject(BuildButtonsStartLiteral())
            parser.AddParsedSubObject(BuildBackButton())
            parser.AddParsedSubObject(BuildBackSeparatorLiteral())
            parser.AddParsedSubObject(BuildGrantPermissionsButton())
            parser.AddParsedSubObject(BuildGrantSeparatorLiteral())
            parser.AddParsedSubObject(BuildGridActions())
            parser.AddParsedSubObject(BuildContainersEndLiteral())
            Return panel
        End Function

        ''' <summary>
        ''' The "&lt;/div&gt;" here closes outerPageContainer, opened in BuildOuterContainerLiteral
        ''' before MainPanel.
        ''' </summary>
        Private Function BuildFormEndLiteral() As LiteralControl
            Return New LiteralControl(vbCrLf & "        <!-- popupmessage is used to display a message from the bottom of the screen informing the user of certain progress to their actions -->" & vbCrLf & "        " & vbCrLf & "    </div>" & vbCrLf)
        End Function

        ''' <summary>
        ''' The hidden field comes first, then the script manager, then the ajax manager, then the
        ''' page content. The ajax manager must follow the script manager, and both come before the
        ''' controls they manage.
        ''' </summary>
        Private Function BuildForm1() As HtmlForm
            Dim pageForm As New HtmlForm()
            form1 = pageForm
            pageForm.ID = "form1"
            Dim parser As IParserAccessor = pageForm
            parser.AddParsedSubObject(BuildFormStartLiteral())
            parser.AddParsedSubObject(BuildHdnBtnPostback())
            parser.AddParsedSubObject(BuildScriptManagerSpacer())
            parser.AddParsedSubObject(BuildRadScriptManager1())
            parser.AddParsedSubObject(BuildAjaxManagerSpacer())
            parser.AddParsedSubObject(BuildRadAjaxManager1())
            parser.AddParsedSubObject(BuildOuterContainerLiteral())
            parser.AddParsedSubObject(BuildMainPanel())
            parser.AddParsedSubObject(BuildFormEndLiteral())
            Return pageForm
        End Function

        Private Function BuildDocumentEndLiteral() As LiteralControl
            Return New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>")
        End Function

        ''' <summary>
        ''' View state is always encrypted for this page. InitializeCulture runs before any child is
        ''' created, so culture settings made there already apply when the controls are built. The
        ''' page's top-level children are then added in document order.
        ''' </summary>
        Private Sub BuildControlTree(ByVal pageControl As admin_templates_viewpermissions_aspx)
            pageControl.ViewStateEncryptionMode = ViewStateEncryptionMode.Always
            InitializeCulture()
            Dim parser As IParserAccessor = pageControl
            parser.AddParsedSubObject(BuildDocumentStartLiteral())
            parser.AddParsedSubObject(BuildHead1())
            parser.AddParsedSubObject(BuildBodyStartLiteral())
            parser.AddParsedSubObject(BuildForm1())
            parser.AddParsedSubObject(BuildDocumentEndLiteral())
        End Sub

        ''' <summary>
        ''' The string resource pointer is set before the tree is built, and RenderSpriteCodeBlock
        ''' reads from it at render time. The file dependencies are attached after the tree exists.
        ''' ValidateInput turns on request validation for the request's input collections, so
        ''' potentially dangerous posted values throw when they are read later.
        ''' </summary>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            Me.SetStringResourcePointer(stringResource, 0)
            BuildControlTree(Me)
            AddWrappedFileDependencies(fileDependencies)
            Request.ValidateInput()
        End Sub

        ''' <summary>
        ''' Returns a fixed integer that ASP.NET uses as this page type's hash.
        ''' </summary>
        Public Overrides Function GetTypeHashCode() As Integer
            Return 937913418
        End Function

        ''' <summary>
        ''' Passes the request straight to the base page, which runs the whole page lifecycle,
        ''' including FrameworkInitialize.
        ''' </summary>
        Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
