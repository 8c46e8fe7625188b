' Stand-in for the commercial Telerik.Web.UI control suite, which no registry serves: only the
' types and members that the page and its markup use. The panels are plain containers (every page
' view shows) and full postbacks stand in for AJAX.
Namespace Telerik.Web.UI

    Public Class RadScriptManager : Inherits Control : End Class
    Public Class RadCodeBlock : Inherits Control : End Class
    Public Class RadAjaxPanel : Inherits Panel : End Class
    Public Class RadTabStrip : Inherits Panel : End Class
    Public Class RadMultiPage : Inherits Panel : End Class
    Public Class RadComboBoxSelectedIndexChangedEventArgs : Inherits EventArgs : End Class

    Public Class RadPageView
        Inherits Panel

        ''' <summary>Renders its contents unindented, so that text boxes inside start their text with no tabs.</summary>
        Protected Overrides Sub RenderContents(w As HtmlTextWriter)
            Dim Indent As Integer = w.Indent
            w.Indent = 0
            MyBase.RenderContents(w)
            w.Indent = Indent
        End Sub
    End Class

    Public Class RadAjaxManager
        Inherits Control

        ''' <summary>Shows the message as a browser alert when the response loads.</summary>
        Public Sub Alert(message As String)
            Page.ClientScript.RegisterStartupScript(GetType(RadAjaxManager), "alert", "alert(" & HttpUtility.JavaScriptStringEncode(message, True) & ");", True)
        End Sub
    End Class

    Public Class RadComboBoxItem
        Public Property Text As String
        Public Property Value As String
        Public Property ToolTip As String = ""
        Public Property Enabled As Boolean = True

        Public Sub New()
        End Sub

        Public Sub New(text As String, value As String)
            Me.Text = text
            Me.Value = value
        End Sub
    End Class

    ''' <summary>
    ''' A select whose items live in the view state; a posted value that differs from the last one
    ''' raises SelectedIndexChanged.
    ''' </summary>
    Public Class RadComboBox
        Inherits WebControl
        Implements IPostBackDataHandler

        Public Event SelectedIndexChanged(sender As Object, e As RadComboBoxSelectedIndexChangedEventArgs)
        Public ReadOnly Property Items As New List(Of RadComboBoxItem)
        Public Property AutoPostBack As Boolean

        Public Property SelectedValue As String
            Get
                Return ViewState("v")
            End Get
            Set(value As String)
                ViewState("v") = value
            End Set
        End Property

        Protected Overrides Function SaveViewState() As Object
            ViewState("i") = Items.SelectMany(Function(i) {i.Text, i.Value, i.ToolTip, i.Enabled.ToString}).ToArray
            Return MyBase.SaveViewState()
        End Function

        Protected Overrides Sub LoadViewState(state As Object)
            MyBase.LoadViewState(state)
            Dim Saved As String() = ViewState("i")
            For n As Integer = 0 To Saved.Length - 1 Step 4
                Items.Add(New RadComboBoxItem(Saved(n), Saved(n + 1)) With {.ToolTip = Saved(n + 2), .Enabled = Saved(n + 3)})
            Next
        End Sub

        Public Function LoadPostData(key As String, posted As Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            If posted(key) Is Nothing OrElse posted(key) = SelectedValue Then Return False
            SelectedValue = posted(key)
            Return True
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
            RaiseEvent SelectedIndexChanged(Me, New RadComboBoxSelectedIndexChangedEventArgs)
        End Sub

        Protected Overrides Sub Render(w As HtmlTextWriter)
            w.Write("<select id=""{0}"" name=""{1}""{2}>", ClientID, UniqueID,
                    If(AutoPostBack, " onchange=""" & Page.ClientScript.GetPostBackEventReference(Me, "") & """", ""))
            For Each i As RadComboBoxItem In Items
                w.Write("<option value=""{0}"" title=""{1}""{2}{3}>{4}</option>", HttpUtility.HtmlAttributeEncode(i.Value),
                        HttpUtility.HtmlAttributeEncode(i.ToolTip), If(i.Value = SelectedValue, " selected", ""),
                        If(i.Enabled, "", " disabled"), HttpUtility.HtmlEncode(i.Text))
            Next
            w.Write("</select>")
        End Sub

    End Class

End Namespace
