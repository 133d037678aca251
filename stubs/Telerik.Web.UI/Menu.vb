' Stand-in for Telerik's RadMenu, which no registry here serves: nested lists of items whose
' clicks post back to the menu and raise ItemClick. Items are child controls of their parent,
' so what a page sets on them after binding survives the postback in view state.
Namespace Telerik.Web.UI
    Public Class MenuItemGroupSettings
        Public Property OffsetX As Integer
        Public Property OffsetY As Integer
    End Class

    Public Class RadMenuItemCollection
        Implements IEnumerable

        Private ReadOnly _owner As Control

        Public Sub New(owner As Control)
            _owner = owner
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As RadMenuItem
            Get
                Return CType(_owner.Controls(index), RadMenuItem)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _owner.Controls.Count
            End Get
        End Property

        Public Sub Add(item As RadMenuItem)
            _owner.Controls.Add(item)
        End Sub

        Public Sub RemoveAt(index As Integer)
            _owner.Controls.RemoveAt(index)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _owner.Controls.GetEnumerator()
        End Function

        ''' <summary>The first item with that text, at any depth.</summary>
        Friend Function FindItemByText(text As String) As RadMenuItem
            For Each item As RadMenuItem In Me
                If item.Text = text Then Return item
                Dim found As RadMenuItem = item.Items.FindItemByText(text)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function
    End Class

    Public Class RadMenuItem
        Inherits WebControl

        Public Sub New()
            Items = New RadMenuItemCollection(Me)
        End Sub

        Public ReadOnly Property Items As RadMenuItemCollection
        ''' <summary>
        ''' GroupSettings, FocusedCssClass, HoveredImageUrl and ExpandedImageUrl are kept but never
        ''' rendered in this stub, unlike Telerik, where they place the child group and change the
        ''' item's look on focus, hover and expand.
        ''' </summary>
        Public ReadOnly Property GroupSettings As New MenuItemGroupSettings()
        Public Property FocusedCssClass As String
        Public Property ImageUrl As String
        Public Property HoveredImageUrl As String
        Public Property ExpandedImageUrl As String

        Public Property Text As String
            Get
                Return If(CStr(ViewState("Text")), "")
            End Get
            Set(value As String)
                ViewState("Text") = value
            End Set
        End Property

        Public Property Value As String
            Get
                Return If(CStr(ViewState("Value")), "")
            End Get
            Set(value As String)
                ViewState("Value") = value
            End Set
        End Property

        ''' <summary>False: a click only opens the item's own items.</summary>
        Public Property PostBack As Boolean
            Get
                Return If(ViewState("PostBack"), True)
            End Get
            Set(value As Boolean)
                ViewState("PostBack") = value
            End Set
        End Property
    End Class

    Public Class RadMenuEventArgs
        Inherits EventArgs

        Public Sub New(item As RadMenuItem)
            Me.Item = item
        End Sub

        Public ReadOnly Property Item As RadMenuItem
    End Class

    Public Class RadMenu
        Inherits WebControl
        Implements IPostBackEventHandler

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
            Items = New RadMenuItemCollection(Me)
        End Sub

        Public ReadOnly Property Items As RadMenuItemCollection
        ''' <summary>
        ''' ExpandAnimation, CollapseAnimation, Skin and ClickToOpen are stored but never read here,
        ''' so the menu renders with no skin or animation; in Telerik they style the menu and decide
        ''' whether root items open on click or on hover.
        ''' </summary>
        Public ReadOnly Property ExpandAnimation As New AnimationSettings()
        Public ReadOnly Property CollapseAnimation As New AnimationSettings()
        Public Property Skin As String
        Public Property ClickToOpen As Boolean
        Public Property OnClientItemClicking As String

        Public Event ItemClick As EventHandler(Of RadMenuEventArgs)

        Public Function FindItemByText(text As String) As RadMenuItem
            Return Items.FindItemByText(text)
        End Function

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            Page.ClientScript.GetPostBackEventReference(Me, "")
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            RenderGroup(writer, Items, "", True)
        End Sub

        Private Sub RenderGroup(writer As HtmlTextWriter, items As RadMenuItemCollection, path As String, visible As Boolean)
            If Not visible Then writer.AddStyleAttribute(HtmlTextWriterStyle.Display, "none")
            writer.RenderBeginTag(HtmlTextWriterTag.Ul)
            For i As Integer = 0 To items.Count - 1
                RenderItem(writer, items(i), path & i)
            Next
            writer.RenderEndTag()
        End Sub

        ''' <summary>
        ''' An enabled item that posts back calls the client function named by
        ''' OnClientItemClicking, when defined, with the item's text; a false return cancels.
        ''' A disabled item shows only its text and tooltip.
        ''' </summary>
        Private Sub RenderItem(writer As HtmlTextWriter, item As RadMenuItem, path As String)
            writer.RenderBeginTag(HtmlTextWriterTag.Li)
            If Not String.IsNullOrEmpty(item.ToolTip) Then writer.AddAttribute(HtmlTextWriterAttribute.Title, item.ToolTip)
            If Not item.Enabled Then
                writer.AddAttribute(HtmlTextWriterAttribute.Class, "rmDisabled")
                writer.RenderBeginTag(HtmlTextWriterTag.Span)
            Else
                writer.AddAttribute(HtmlTextWriterAttribute.Href, "#")
                If item.PostBack Then
                    ' Telerik calls the OnClientItemClicking handler with the menu and an
                    ' event-arguments object and cancels through args.set_cancel(true); this stub
                    ' calls it with the anchor and the item's text and cancels only when it
                    ' returns false.
                    writer.AddAttribute(HtmlTextWriterAttribute.Onclick,
                        "var f = window[" & HttpUtility.JavaScriptStringEncode(If(OnClientItemClicking, ""), True) & "]; " &
                        "if (typeof f == 'function' && f(this, " & HttpUtility.JavaScriptStringEncode(item.Text, True) & ") === false) return false; " &
                        Page.ClientScript.GetPostBackEventReference(Me, path) & "; return false;")
                Else
                    writer.AddAttribute(HtmlTextWriterAttribute.Onclick, "var g = this.parentNode.getElementsByTagName('ul')[0]; g.style.display = g.style.display == 'none' ? '' : 'none'; return false;")
                End If
                writer.RenderBeginTag(HtmlTextWriterTag.A)
            End If
            If Not String.IsNullOrEmpty(item.ImageUrl) Then
                writer.AddAttribute(HtmlTextWriterAttribute.Src, ResolveClientUrl(item.ImageUrl))
                writer.AddAttribute(HtmlTextWriterAttribute.Alt, "")
                writer.RenderBeginTag(HtmlTextWriterTag.Img)
                writer.RenderEndTag()
            End If
            writer.WriteEncodedText(item.Text)
            ' An item that only opens others shows the skin's arrow, so that it can be seen without its image.
            If item.Text = "" AndAlso item.Items.Count > 0 Then writer.Write("&#9662;")
            writer.RenderEndTag()
            If item.Items.Count > 0 Then RenderGroup(writer, item.Items, path & ":", False)
            writer.RenderEndTag()
        End Sub

        Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            Dim items As RadMenuItemCollection = Me.Items, item As RadMenuItem = Nothing
            For Each index As String In eventArgument.Split(":"c)
                item = items(CInt(index))
                items = item.Items
            Next
            If item.Enabled AndAlso item.PostBack Then RaiseEvent ItemClick(Me, New RadMenuEventArgs(item))
        End Sub
    End Class
End Namespace
