' Stand-in for the Telerik.Web.UI AJAX controls and SkinRegistrar, which no registry here
' serves: plain HTML and ordinary Web Forms postbacks; partial updates are not rebuilt, and the
' settings the page makes are kept as it sets them.
Imports System.Web.UI.HtmlControls

<Assembly: WebResource("Telerik.Web.UI.Skins.Metro.Common.radActionsSprite.png", "image/png")>

Namespace Telerik.Web
    Public NotInheritable Class SkinRegistrar
        Private Sub New()
        End Sub

        ''' <summary>The address of a resource embedded in this assembly.</summary>
        Public Shared Function GetWebResourceUrl(page As Page, type As Type, name As String) As String
            Return page.ClientScript.GetWebResourceUrl(type, name)
        End Function
    End Class
End Namespace

Namespace Telerik.Web.UI
    Public Class RadScriptManager
        Inherits ScriptManager
    End Class

    ''' <summary>A plain control whose content the page's render delegate writes.</summary>
    Public Class RadCodeBlock
        Inherits Control
    End Class

    Public Class RadAjaxPanel
        Inherits Panel
    End Class

    Public Enum AnimationType
        None
        Linear
        InQuad
        OutQuad
        InOutQuad
        OutQuint
    End Enum

    Public Class AnimationSettings
        Public Property Type As AnimationType
        Public Property Duration As Integer
    End Class

    Public Class AjaxClientEvents
        Public Property OnRequestStart As String
    End Class

    Public Class AjaxUpdatedControl
        Public Property ControlID As String
        Public Property UpdatePanelRenderMode As UpdatePanelRenderMode
    End Class

    Public Class AjaxUpdatedControlsCollection
        Inherits ObjectModel.Collection(Of AjaxUpdatedControl)
    End Class

    Public Class AjaxSetting
        Public Property AjaxControlID As String
        Public ReadOnly Property UpdatedControls As New AjaxUpdatedControlsCollection()
    End Class

    Public Class AjaxSettingsCollection
        Inherits ObjectModel.Collection(Of AjaxSetting)
    End Class

    Public Class AjaxRequestEventArgs
        Inherits EventArgs

        Public Sub New(argument As String)
            Me.Argument = argument
        End Sub

        Public ReadOnly Property Argument As String
    End Class

    ''' <summary>
    ''' Renders, under its ClientID, an element whose ajaxRequest(argument) posts back to the
    ''' manager, which then raises AjaxRequest.
    ''' </summary>
    Public Class RadAjaxManager
        Inherits WebControl
        Implements IPostBackEventHandler

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Span)
        End Sub

        Public ReadOnly Property ClientEvents As New AjaxClientEvents()
        Public ReadOnly Property AjaxSettings As New AjaxSettingsCollection()

        Public Event AjaxRequest As EventHandler(Of AjaxRequestEventArgs)

        ''' <summary>Shows the message in a browser alert when the response loads.</summary>
        Public Sub Alert(message As String)
            ScriptManager.RegisterStartupScript(Page, GetType(RadAjaxManager), "RadAjaxManagerAlert", "alert(" & HttpUtility.JavaScriptStringEncode(message, True) & ");", True)
        End Sub

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            Page.ClientScript.GetPostBackEventReference(Me, "")
        End Sub

        Protected Overrides Sub Render(writer As HtmlTextWriter)
            MyBase.Render(writer)
            writer.Write("<script type=""text/javascript"">document.getElementById(" & HttpUtility.JavaScriptStringEncode(ClientID, True) &
                         ").ajaxRequest = function (argument) { __doPostBack(" & HttpUtility.JavaScriptStringEncode(UniqueID, True) & ", argument || """"); };</script>")
        End Sub

        Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            RaiseEvent AjaxRequest(Me, New AjaxRequestEventArgs(eventArgument))
        End Sub
    End Class
End Namespace
