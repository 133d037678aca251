' Stand-in for Telerik's RadComboBox, which no registry here serves: a select list that posts
' back its choice and raises SelectedIndexChanged when the choice differs from the last one.
Namespace Telerik.Web.UI
    Public Class RadComboBoxItem
        Inherits WebControl

        Private _value As String

        Public Property Text As String = ""
        Public Property ImageUrl As String

        ''' <summary>Falls back to Text when no value is set.</summary>
        Public Property Value As String
            Get
                Return If(_value, Text)
            End Get
            Set(value As String)
                _value = value
            End Set
        End Property
    End Class

    Public Class RadComboBoxItemCollection
        Inherits ObjectModel.Collection(Of RadComboBoxItem)
    End Class

    ''' <summary>The page reads the new choice from the combo box itself.</summary>
    Public Class RadComboBoxSelectedIndexChangedEventArgs
        Inherits EventArgs
    End Class

    Public Class RadComboBox
        Inherits WebControl
        Implements IPostBackDataHandler

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Select)
        End Sub

        Public Property Skin As String
        Public Property AutoPostBack As Boolean
        Public Property OnClientSelectedIndexChanging As String
        Public ReadOnly Property Items As New RadComboBoxItemCollection()

        Public Event SelectedIndexChanged As EventHandler(Of RadComboBoxSelectedIndexChangedEventArgs)

        Public Property SelectedIndex As Integer
            Get
                Return If(ViewState("SelectedIndex"), 0)
            End Get
            Set(value As Integer)
                ViewState("SelectedIndex") = value
            End Set
        End Property

        Public Property SelectedValue As String
            Get
                Return If(SelectedIndex < Items.Count, Items(SelectedIndex).Value, "")
            End Get
            Set(value As String)
                Dim index As Integer = IndexOfValue(value)
                If index >= 0 Then SelectedIndex = index
            End Set
        End Property

        Private Function IndexOfValue(value As String) As Integer
            For i As Integer = 0 To Items.Count - 1
                If Items(i).Value = value Then Return i
            Next
            Return -1
        End Function

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            MyBase.AddAttributesToRender(writer)
            ' Telerik calls the OnClientSelectedIndexChanging handler with its client combo box
            ' and an event args object whose set_cancel(true) cancels the change; this stub passes
            ' the select element and the chosen option element instead.
            If AutoPostBack Then
                ' The client function named by OnClientSelectedIndexChanging may cancel the change
                ' by returning false; the list then goes back to its choice.
                writer.AddAttribute(HtmlTextWriterAttribute.Onchange,
                    "var f = window[" & HttpUtility.JavaScriptStringEncode(If(OnClientSelectedIndexChanging, ""), True) & "]; " &
                    "if (typeof f == 'function' && f(this, this.options[this.selectedIndex]) === false) { this.selectedIndex = " & SelectedIndex & "; return; } " &
                    Page.ClientScript.GetPostBackEventReference(Me, ""))
            End If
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
            Dim index As Integer = IndexOfValue(postCollection(postDataKey))
            If index < 0 OrElse index = SelectedIndex Then Return False
            SelectedIndex = index
            Return True
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
            ' Telerik's args carry Text, Value, OldText and OldValue, but these carry none, so a
            ' handler has no way to learn the previous choice.
            RaiseEvent SelectedIndexChanged(Me, New RadComboBoxSelectedIndexChangedEventArgs())
        End Sub
    End Class
End Namespace
