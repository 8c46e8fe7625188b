''' <summary>
''' Shows the text that an earlier request left in the session under FunctionCall.
''' </summary>
Public Class error_recordnotfound
    Inherits System.Web.UI.Page

    Protected WithEvents FunctionCall As Global.System.Web.UI.WebControls.Literal

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        FunctionCall.Text = Session("FunctionCall")

    End Sub

End Class
