' Stand-in for the Telerik UI controls (Telerik.Web.UI, commercial, served by no registry):
' plain controls with only the members this application calls. They render plain HTML and
' post back what the page reads; AJAX settings are kept but requests are full postbacks.
Imports System.Collections.Specialized
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Telerik.Web.UI

    ''' <summary>Renders its content as it stands.</summary>
    Public Class RadCodeBlock
        Inherits Control
    End Class

    Public Class RadScriptManager
        Inherits ScriptManager
    End Class

    ''' <summary>Keeps its AJAX settings; renders nothing, so requests are full postbacks.</summary>
    Public Class RadAjaxManager
        Inherits WebControl

        Public ReadOnly Property AjaxSettings As New AjaxSettingsCollection

        Protected Overrides Sub Render(writer As HtmlTextWriter)
        End Sub
    End Class

    Public Class AjaxSettingsCollection
        Inherits List(Of AjaxSetting)
    End Class

    Public Class AjaxSetting
        Public Property AjaxControlID As String
        Public ReadOnly Property UpdatedControls As New AjaxUpdatedControlsCollection
    End Class

    Public Class AjaxUpdatedControlsCollection
        Inherits List(Of AjaxUpdatedControl)
    End Class

    Public Class AjaxUpdatedControl
        Public Property ControlID As String
    End Class

    Public Class SearchBoxDropDownSettings
        Public Property Height As Unit
    End Class

    Public Class SearchContextItem
        Public Sub New(text As String, key As String)
            Me.Text = text
            Me.Key = key
        End Sub

        Public ReadOnly Property Text As String
        Public ReadOnly Property Key As String
    End Class

    Public Class SearchContext
        Public Property ShowDefaultItem As Boolean
        Public ReadOnly Property Items As New List(Of SearchContextItem)
        Public Property SelectedIndex As Integer

        Public ReadOnly Property SelectedItem As SearchContextItem
            Get
                Return Items(SelectedIndex)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A list of its context items (named as the control, posting the chosen index) and a text box
    ''' (named with "$Input"); the text, the items and the chosen item are kept across postbacks.
    ''' </summary>
    Public Class RadSearchBox
        Inherits WebControl
        Implements IPostBackDataHandler

        Public Property Skin As String
        Public ReadOnly Property DropDownSettings As New SearchBoxDropDownSettings
        Public Property ShowSearchButton As Boolean
        Public Property ShowLoadingIcon As Boolean
        Public Property EnableAutoComplete As Boolean
        Public ReadOnly Property SearchContext As New SearchContext

        Public Property Text As String
            Get
                Return If(CStr(ViewState("Text")), "")
            End Get
            Set(value As String)
                ViewState("Text") = value
            End Set
        End Property

        Protected Overrides Function SaveViewState() As Object
            Dim items As New ArrayList
            For Each item In SearchContext.Items
                items.Add(New Pair(item.Text, item.Key))
            Next
            Return New Triplet(MyBase.SaveViewState(), items, SearchContext.SelectedIndex)
        End Function

        Protected Overrides Sub LoadViewState(savedState As Object)
            Dim state = CType(savedState, Triplet)
            MyBase.LoadViewState(state.First)
            For Each item As Pair In CType(state.Second, ArrayList)
                SearchContext.Items.Add(New SearchContextItem(CStr(item.First), CStr(item.Second)))
            Next
            SearchContext.SelectedIndex = CInt(state.Third)
        End Sub

        Public Function LoadPostData(postDataKey As String, postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            SearchContext.SelectedIndex = CInt(postCollection(postDataKey))
            Text = If(postCollection(postDataKey & "$Input"), Text)
            ' Returning False means RaisePostDataChangedEvent is never called, so this stub raises
            ' no server event on a postback, whereas Telerik's RadSearchBox raises its Search
            ' event when a search is submitted.
            Return False
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub

        ''' <summary>
        ''' Renders a plain select and text box and never reads Skin, DropDownSettings,
        ''' ShowSearchButton, ShowLoadingIcon or EnableAutoComplete, which Telerik's RadSearchBox
        ''' applies to its styled box, button and drop-down.
        ''' </summary>
        Protected Overrides Sub Render(writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            writer.RenderBeginTag(HtmlTextWriterTag.Select)
            For index = 0 To SearchContext.Items.Count - 1
                writer.AddAttribute(HtmlTextWriterAttribute.Value, index.ToString)
                If index = SearchContext.SelectedIndex Then writer.AddAttribute(HtmlTextWriterAttribute.Selected, "selected")
                writer.RenderBeginTag(HtmlTextWriterTag.Option)
                writer.WriteEncodedText(SearchContext.Items(index).Text)
                writer.RenderEndTag()
            Next
            writer.RenderEndTag()
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "text")
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID & "$Input")
            writer.AddAttribute(HtmlTextWriterAttribute.Value, Text)
            AddAttributesToRender(writer)
            writer.RenderBeginTag(HtmlTextWriterTag.Input)
            writer.RenderEndTag()
        End Sub
    End Class

End Namespace
