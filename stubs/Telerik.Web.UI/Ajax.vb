' Stand-in for the Telerik Ajax controls (RadCodeBlock, RadScriptManager, RadAjaxPanel,
' RadAjaxManager). Client-side Ajax is not rebuilt: every request is a full postback.

<Assembly: WebResource("Telerik.Web.UI.Skins.Metro.Common.radActionsSprite.png", "image/png")>

Namespace Telerik.Web.UI

    ''' <summary>
    ''' A plain container: its children render as usual, or through a render delegate.
    ''' </summary>
    Public Class RadCodeBlock
        Inherits Control
    End Class

    Public Class RadScriptManager
        Inherits ScriptManager
    End Class

    ''' <summary>
    ''' A div. Not a naming container, so controls inside it stay findable by their own IDs.
    ''' </summary>
    Public Class RadAjaxPanel
        Inherits Panel
    End Class

    Public Class AjaxUpdatedControl
        Public Property ControlID As String
        Public Property UpdatePanelRenderMode As UpdatePanelRenderMode
    End Class

    Public Class AjaxUpdatedControlsCollection
        Inherits List(Of AjaxUpdatedControl)
    End Class

    Public Class AjaxSetting
        Public Property AjaxControlID As String
        Public ReadOnly Property UpdatedControls As New AjaxUpdatedControlsCollection
    End Class

    Public Class AjaxSettingsCollection
        Inherits List(Of AjaxSetting)
    End Class

    Public Class AjaxRequestEventArgs
        Inherits EventArgs

        Public ReadOnly Property Argument As String

        Public Sub New(argument As String)
            Me.Argument = argument
        End Sub
    End Class

    ''' <summary>
    ''' Renders nothing. A postback whose event target is the manager raises AjaxRequest with
    ''' the postback's argument.
    ''' </summary>
    Public Class RadAjaxManager
        Inherits WebControl
        Implements IPostBackEventHandler

        Public ReadOnly Property AjaxSettings As New AjaxSettingsCollection

        Public Event AjaxRequest(sender As Object, e As AjaxRequestEventArgs)

        Protected Overrides Sub Render(writer As HtmlTextWriter)
        End Sub

        Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            RaiseEvent AjaxRequest(Me, New AjaxRequestEventArgs(eventArgument))
        End Sub
    End Class

End Namespace

Namespace Telerik.Web

    Public Class SkinRegistrar

        ''' <summary>
        ''' The URL of a web resource embedded in the assembly of the given type.
        ''' </summary>
        Public Shared Function GetWebResourceUrl(page As Page, type As Type, name As String) As String
            Return page.ClientScript.GetWebResourceUrl(type, name)
        End Function

    End Class

End Namespace
