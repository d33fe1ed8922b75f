' Stand-in for the Telerik RadComboBox: a plain <select> that keeps its selection across
' postbacks and posts back on change. Skins and the drop-down animation are not rebuilt.

Namespace Telerik.Web.UI

    Public Class RadComboBoxItem
        Inherits WebControl

        Private itemValue As String = ""

        Public Property Text As String = ""
        Public Property ImageUrl As String

        ''' <summary>
        ''' An item with no value takes its text as value.
        ''' </summary>
        Public Property Value As String
            Get
                Return If(itemValue = "", Text, itemValue)
            End Get
            Set(value As String)
                itemValue = value
            End Set
        End Property
    End Class

    Public Class RadComboBoxItemCollection
        Inherits List(Of RadComboBoxItem)
    End Class

    ''' <summary>
    ''' Carries no data in this stub, unlike Telerik's, whose arguments give the new and old text
    ''' and value; a handler here must read SelectedValue from the combo box instead.
    ''' </summary>
    Public Class RadComboBoxSelectedIndexChangedEventArgs
        Inherits EventArgs
    End Class

    Public Class RadComboBox
        Inherits WebControl
        Implements IPostBackDataHandler

        Public Property Skin As String
        Public Property AutoPostBack As Boolean
        Public Property OnClientSelectedIndexChanging As String
        Public ReadOnly Property Items As New RadComboBoxItemCollection

        Public Event SelectedIndexChanged(sender As Object, e As RadComboBoxSelectedIndexChangedEventArgs)

        ''' <summary>
        ''' SelectedIndex is private in this stub, unlike Telerik's public property, so a page can
        ''' only change the selection through SelectedValue.
        ''' </summary>
        Private Property SelectedIndex As Integer
            Get
                Return CInt(If(ViewState("SelectedIndex"), 0))
            End Get
            Set(value As Integer)
                ViewState("SelectedIndex") = value
            End Set
        End Property

        Public Property SelectedValue As String
            Get
                Return Items(SelectedIndex).Value
            End Get
            Set(value As String)
                SelectedIndex = Items.FindIndex(Function(item) item.Value = value)
            End Set
        End Property

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Select
            End Get
        End Property

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            ClientEvents.Register(Page)
        End Sub

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            If AutoPostBack Then
                writer.AddAttribute(HtmlTextWriterAttribute.Onchange,
                    ClientEvents.CallThenPostBack(Me, OnClientSelectedIndexChanging, "this.options[this.selectedIndex].text", "this.value", ""))
            End If
            MyBase.AddAttributesToRender(writer)
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            For i As Integer = 0 To Items.Count - 1
                writer.AddAttribute(HtmlTextWriterAttribute.Value, Items(i).Value)
                If i = SelectedIndex Then writer.AddAttribute(HtmlTextWriterAttribute.Selected, "selected")
                writer.RenderBeginTag(HtmlTextWriterTag.Option)
                writer.WriteEncodedText(Items(i).Text)
                writer.RenderEndTag()
            Next
        End Sub

        Public Function LoadPostData(postDataKey As String, postCollection As Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim index As Integer = Items.FindIndex(Function(item) item.Value = postCollection(postDataKey))
            If index < 0 OrElse index = SelectedIndex Then Return False
            SelectedIndex = index
            Return True
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
            RaiseEvent SelectedIndexChanged(Me, New RadComboBoxSelectedIndexChangedEventArgs())
        End Sub

    End Class

End Namespace
