' Stand-in for the Telerik RadMenu: nested item lists rendered as plain HTML lists. An item
' posts back to the menu with its place and the value it was shown with; skins, animations and
' the client-side opening of the lists are not rebuilt (every list is shown).

Namespace Telerik.Web.UI

    Friend Module ClientEvents

        ''' <summary>
        ''' Registers the script that builds the argument object handed to a page's client
        ''' function: get_item() with get_text() and get_value(), and set_cancel(bool). An error in
        ''' that function (the site scripts it calls, such as its popup message, are not part of
        ''' this project) is logged and does not stop the postback; only set_cancel does.
        ''' </summary>
        Sub Register(page As Page)
            page.ClientScript.RegisterClientScriptBlock(GetType(ClientEvents), "args",
                "function telerikEventArgs(text, value) { return { cancel: false, set_cancel: function (c) { this.cancel = c; }, " &
                "get_item: function () { return { get_text: function () { return text; }, get_value: function () { return value; } }; } }; }" & vbCrLf &
                "function telerikClientEvent(handler, sender, text, value) { var args = telerikEventArgs(text, value); " &
                "if (handler && typeof window[handler] == 'function') { try { window[handler](sender, args); } catch (e) { console.error(e); } } return !args.cancel; }", True)
        End Sub

        ''' <summary>
        ''' Client script that calls the page's handler with the item's text and value (script
        ''' expressions), then posts back unless the handler cancelled. Mono writes the postback
        ''' argument into the script as it is, so it is escaped here.
        ''' </summary>
        Function CallThenPostBack(control As Control, handler As String, text As String, value As String, argument As String) As String
            Return String.Format("if (telerikClientEvent({0}, this, {1}, {2})) {3};", Quote(handler), text, value,
                control.Page.ClientScript.GetPostBackEventReference(control, HttpUtility.JavaScriptStringEncode(argument)))
        End Function

        Function Quote(text As String) As String
            Return "'" & HttpUtility.JavaScriptStringEncode(text) & "'"
        End Function

    End Module

    Public Class RadMenuItemGroupSettings
        Public Property OffsetX As Integer
        Public Property OffsetY As Integer
    End Class

    Public Class RadMenuItem
        Inherits WebControl

        Public Property Text As String = ""
        Public Property Value As String = ""
        Public Property ImageUrl As String = ""
        Public Property HoveredImageUrl As String
        Public Property ExpandedImageUrl As String
        Public Property FocusedCssClass As String
        Public Property PostBack As Boolean = True
        Public ReadOnly Property GroupSettings As New RadMenuItemGroupSettings
        Public ReadOnly Property Items As New RadMenuItemCollection
    End Class

    Public Class RadMenuItemCollection
        Inherits List(Of RadMenuItem)
    End Class

    Public Class RadMenuEventArgs
        Inherits EventArgs

        Public ReadOnly Property Item As RadMenuItem

        Public Sub New(item As RadMenuItem)
            Me.Item = item
        End Sub
    End Class

    Public Class RadMenu
        Inherits WebControl
        Implements IPostBackEventHandler

        Public Property Skin As String
        Public Property ClickToOpen As Boolean
        Public Property OnClientItemClicking As String
        Public ReadOnly Property Items As New RadMenuItemCollection

        Public Event ItemClick(sender As Object, e As RadMenuEventArgs)

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Div
            End Get
        End Property

        ''' <summary>
        ''' The item with that text at any level, or Nothing.
        ''' </summary>
        Public Function FindItemByText(text As String) As RadMenuItem
            Return FindItem(Items, text)
        End Function

        Private Function FindItem(items As RadMenuItemCollection, text As String) As RadMenuItem
            For Each item As RadMenuItem In items
                If item.Text = text Then Return item
                Dim found As RadMenuItem = FindItem(item.Items, text)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            ClientEvents.Register(Page)
        End Sub

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Class, "RadMenu RadMenu_" & Skin)
            MyBase.AddAttributesToRender(writer)
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            RenderItems(writer, Items, "")
        End Sub

        ''' <summary>
        ''' An item's place is its index path from the root, such as "0:3". Its postback argument
        ''' is the place, "|" and its value.
        ''' </summary>
        Private Sub RenderItems(writer As HtmlTextWriter, items As RadMenuItemCollection, parentPlace As String)
            writer.Write("<ul class=""" & If(parentPlace = "", "rmRootGroup", "rmGroup") & """>")
            For i As Integer = 0 To items.Count - 1
                Dim item As RadMenuItem = items(i)
                If Not item.Visible Then Continue For
                Dim place As String = parentPlace & i
                Dim linkClass As String = If(parentPlace = "", "rmLink rmRootLink", "rmLink")
                Dim content As String = If(item.ImageUrl = "", "", "<img class=""rmLeftImage"" alt="""" src=""" & HttpUtility.HtmlAttributeEncode(ResolveUrl(item.ImageUrl)) & """ />") &
                    "<span class=""rmText"">" & HttpUtility.HtmlEncode(item.Text) & "</span>"
                writer.Write("<li class=""rmItem"">")
                If Not item.Enabled Then
                    writer.Write("<span class=""" & linkClass & " rmDisabled"" title=""" & HttpUtility.HtmlAttributeEncode(item.ToolTip) & """>" & content & "</span>")
                ElseIf item.PostBack Then
                    Dim argument As String = place & "|" & item.Value
                    Page.ClientScript.RegisterForEventValidation(UniqueID, argument)
                    writer.Write("<a class=""" & linkClass & """ href=""#"" onclick=""" &
                        HttpUtility.HtmlAttributeEncode(ClientEvents.CallThenPostBack(Me, OnClientItemClicking, Quote(item.Text), Quote(item.Value), argument) & " return false;") & """>" & content & "</a>")
                Else
                    writer.Write("<span class=""" & linkClass & """>" & content & "</span>")
                End If
                If item.Items.Count > 0 Then RenderItems(writer, item.Items, place & ":")
                writer.Write("</li>")
            Next
            writer.Write("</ul>")
        End Sub

        ''' <summary>
        ''' The item takes back the value it was shown with: the grid's rows may have changed since.
        ''' </summary>
        Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            Page.ClientScript.ValidateEvent(UniqueID, eventArgument)
            Dim parts As String() = eventArgument.Split(New Char() {"|"c}, 2)
            Dim item As RadMenuItem = Nothing
            Dim level As RadMenuItemCollection = Items
            For Each index As String In parts(0).Split(":"c)
                item = level(CInt(index))
                level = item.Items
            Next
            item.Value = parts(1)
            RaiseEvent ItemClick(Me, New RadMenuEventArgs(item))
        End Sub

    End Class

End Namespace
