Namespace Passwordstate

    Public Class Common

        ''' <summary>
        ''' Sends a request with no signed-in user to the sign-in, which comes back to ReturnPath.
        ''' </summary>
        Public Shared Sub QuerySessionStatus(ByVal ReturnPath As String)

            If HttpContext.Current.Session("UserID") Is Nothing Then
                HttpContext.Current.Response.Redirect("/signin.aspx?ReturnUrl=" & HttpUtility.UrlEncode(ReturnPath))
            End If

        End Sub

        ''' <summary>
        ''' The head markup that styles the classes the pages use.
        ''' </summary>
        Public Shared Function ReturnCSSStyling() As String

            Return "<style type=""text/css"">" & _
                "body { font-family: Arial, sans-serif; font-size: 13px; } " & _
                ".stLink2 { margin-right: 12px; } " & _
                ".stLink2_Disabled { margin-right: 12px; color: #999; text-decoration: none; cursor: default; } " & _
                "</style>"

        End Function

        ''' <summary>
        ''' Runs SQL with its parameters on the site's connection string and returns the rows.
        ''' </summary>
        Friend Shared Function Query(ByVal StrSQL As String, ByVal ParamArray Parameters() As SqlParameter) As DataTable

            Using SQLConnection As New SqlConnection(ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
                SQLConnection.Open()
                Dim SQLCmd As New SqlCommand(StrSQL, SQLConnection)
                SQLCmd.Parameters.AddRange(Parameters)
                Dim DT As New DataTable
                DT.Load(SQLCmd.ExecuteReader)
                Return DT
            End Using

        End Function

    End Class

End Namespace
