''' <summary>
''' Stand-in for the product's sign-in, which is not rebuilt here: it signs in the account that the
''' web.config setting SignInAccount names, puts that account's session values into the session and
''' returns to ReturnUrl.
''' </summary>
Public Class signin
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim DT As DataTable = Passwordstate.Common.Query("SELECT UserID, DefaultPasswordGenerator, PreventPersonalGenerator, " & _
            "PreventGeneratorChange, BadPasswordStrengthIndicator, UseRegExMatchingBadPasswords, PassiveNode " & _
            "FROM UserAccounts WHERE UserID = @UserID", New SqlParameter("@UserID", ConfigurationManager.AppSettings("SignInAccount")))

        For Each DC As DataColumn In DT.Columns
            Session(DC.ColumnName) = DT.Rows(0)(DC)
        Next
        Response.Redirect(Request.QueryString("ReturnUrl"))

    End Sub

End Class
