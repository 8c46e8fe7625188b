' Code-behind for a web page that makes batches of random passwords from a chosen set of generator
' options, shows them one per line, can spell each one out, and can save the current options back.
' On first load the combo box is filled with the generators the session may use and the session
' default is selected. PopulateFields then copies that generator's stored options into the form
' and sets which inputs and validators are enabled. The Generate and Spell buttons share
' GenerateRandomPasswords, which fills badPasswordsArray through ReturnBadPasswordsArray before
' CheckForBadPasswords screens each candidate, and it drops duplicates. Session values decide
' which generators and buttons are usable and whether the banned list is consulted at all.
Imports System.Data.SqlClient
Imports Telerik.Web.UI
Imports System.Web

Public Class passwords_generate_default
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Control fields bound to the page markup; WithEvents is what lets the Handles clauses below
    ''' attach to the three buttons, the three mode check boxes and the combo box.
    ''' </summary>
    Protected WithEvents litHead As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents RadCodeBlock As Global.Telerik.Web.UI.RadCodeBlock
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents RadScriptManager1 As Global.Telerik.Web.UI.RadScriptManager
    Protected WithEvents RadAjaxManager1 As Global.Telerik.Web.UI.RadAjaxManager
    Protected WithEvents Image2 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents RadTabStrip1 As Global.Telerik.Web.UI.RadTabStrip
    Protected WithEvents PasswordGeneratorComboBox As Global.Telerik.Web.UI.RadComboBox
    Protected WithEvents NoPasswords As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents GenerateButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents SpellButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents SelectAllButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents RandomPasswords As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents GeneratePasswordsPage As Global.Telerik.Web.UI.RadPageView
    Protected WithEvents IncludeAlphaSpecial As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents MinLength As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents MaxLength As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents LowerCaseChars As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents UpperCaseChars As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents NumberChars As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents IncludeHigherAlphaRatio As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents IncludeAmbiguousChars As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents PG_ExcludeChars As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents IncludeSpecialChars As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents SpecialChars As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents IncludeBrackets As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents BracketChars As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents GeneratePattern As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents Pattern As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents AlphaSpecPage As Global.Telerik.Web.UI.RadPageView
    Protected WithEvents IncludeWordPhrases As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents NumberOfWords As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents MaxWordLength As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents PrefixAppend As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents SeparateWords As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents WordPhrasePage As Global.Telerik.Web.UI.RadPageView
    Protected WithEvents RadMultiPage1 As Global.Telerik.Web.UI.RadMultiPage
    Protected WithEvents SaveButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents ButtonDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents MainPanel As Global.Telerik.Web.UI.RadAjaxPanel
    Protected WithEvents NumberPasswords_ExpressionValidator As Global.System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents NumberPasswords_RequiredFieldValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents AS_MinLength_ExpressionsValidator As Global.System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents AS_MaxLength_ExpressionValidator As Global.System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents AS_MinLength_RequiredFieldValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents AS_MaxLength_RequiredFieldValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents WP_NumberWords_RegularExpressionValidator As Global.System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents WP_MaximumWords_RegularExpressionValidator As Global.System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents WP_NumberWords_RequiredFieldValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents WP_MaximumWords_RequiredFieldValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Banned passwords in descending length order, filled by ReturnBadPasswordsArray. It starts
    ''' empty on each new page instance and is only appended to, so it must be filled before
    ''' CheckForBadPasswords is called, or every candidate passes.
    ''' </summary>
    Dim badPasswordsArray As New ArrayList

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Setup runs only on the first request; on postbacks the controls keep their values from
        ' view state and the event handlers below work on those.
        If Not Page.IsPostBack Then

            Passwordstate.Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)

            litHead.Text = System.Environment.NewLine & Passwordstate.Common.ReturnCSSStyling()

            ' IE gets a fixed CSS height for the output box, while other browsers get a row count
            ' of 21.
            If Page.Request.Browser.Browser = "IE" Then
                RandomPasswords.Style("height") = "330px;"
            Else
                RandomPasswords.Rows = 21
            End If

            ' Order matters: QueryPasswordGenerators fills the combo box and selects the session
            ' default, and PopulateFields reads that selected value, so it has to come second.
            QueryPasswordGenerators()
            PopulateFields(PasswordGeneratorComboBox.SelectedValue)

            ' Either session flag disables the Save button and strips its client-side click
            ' script; only the first flag also explains why in the tooltip.
            If Session("PreventPersonalGenerator") = "True" Then
                Me.SaveButton.Enabled = False
                Me.SaveButton.OnClientClick = Nothing
                Me.SaveButton.ToolTip = "Your Passwordstate Security Administrator(s) are preventing the use of Personal Password Generator settings, causing this button to be disabled."
                Me.SaveButton.CssClass = "stLink2_Disabled"
            End If

            If Session("PassiveNode") = True Then
                SaveButton.Enabled = False
                SaveButton.OnClientClick = Nothing
                SaveButton.CssClass = "stLink2_Disabled"
            End If

        End If

    End Sub

    ''' <summary>
    ''' Fills PasswordGeneratorComboBox with an optional personal entry of value "0" first, then one
    ''' item per generator row carrying its name, ID and description tooltip, and finally selects
    ''' the session default. When generator changes are prevented, the other generators are still
    ''' listed but disabled.
    ''' </summary>
    Sub QueryPasswordGenerators()

        Dim DT As New DataTable

        Dim Fields(0) As String
        Fields(0) = ""
        DT = Passwordstate.PasswordGenerator.QueryPasswordGenerators(Fields)

        ' The personal entry is added only when this session value is exactly the string "False";
        ' any other value, unset included, leaves it out.
        If Session("PreventPersonalGenerator") = "False" Then
            Dim RCBI_Personal As New RadComboBoxItem
            RCBI_Personal.Text = "My Personal Generator Options"
            RCBI_Personal.Value = "0"

            If Session("PreventGeneratorChange") = "True" And Session("DefaultPasswordGenerator") <> "0" Then
                RCBI_Personal.Enabled = False
                RCBI_Personal.ToolTip = "Your Passwordstate Security Administrator(s) have disabled the use of this Password Generator Policy"
            End If

            PasswordGeneratorComboBox.Items.Add(RCBI_Personal)
        End If

        ' An empty generator list records the page and method in the session and sends the user to
        ' the not-found page. Redirect with False does not end the response, so the selection
        ' below and PopulateFields in Page_Load still run.
        If DT.Rows.Count = 0 Then
            Session("FunctionCall") = "Page = " & Page.Request.Url.AbsolutePath & ", Method = " & System.Reflection.MethodBase.GetCurrentMethod().Name
            Response.Redirect("/error/recordnotfound.aspx", False)
        Else
            For Each DR As DataRow In DT.Rows
                Dim PasswordGeneratorItemToAdd As New RadComboBoxItem(DR("GeneratorName").ToString, DR("PasswordGeneratorID"))
                PasswordGeneratorItemToAdd.ToolTip = DR("GeneratorDescription")
                PasswordGeneratorComboBox.Items.Add(PasswordGeneratorItemToAdd)

                ' For example, with default "3", rows with IDs 1, 2 and 4 are added disabled and
                ' only 3 stays selectable.
                If Session("PreventGeneratorChange") = "True" AndAlso DR("PasswordGeneratorID") <> Session("DefaultPasswordGenerator") Then
                    PasswordGeneratorItemToAdd.Enabled = False
                    PasswordGeneratorItemToAdd.ToolTip = "Your Passwordstate Security Administrator(s) have disabled the use of this Password Generator Policy"
                End If

            Next
        End If

        DT.Dispose()

        ' Set only after every item exists, so the default can be found among them.
        PasswordGeneratorComboBox.SelectedValue = Session("DefaultPasswordGenerator")

    End Sub

    ''' <summary>
    ''' Copies one generator's stored options into the form and switches inputs and validators on or
    ''' off to match. Each row overwrites every field, so with several rows the last one wins; with
    ''' none, the user is redirected and the form keeps its values. The count box is reset to 15 on
    ''' every call, including each combo box change.
    ''' </summary>
    Sub PopulateFields(ByVal PasswordGeneratorID As Integer)

        Dim DT As New DataTable
        ' The ID arrives as the combo box's selected value, converted to Integer by the parameter.
        DT = Passwordstate.PasswordGenerator.QueryPasswordGeneratorOptions(PasswordGeneratorID)

        If DT.Rows.Count = 0 Then
            Session("FunctionCall") = "Page = " & Page.Request.Url.AbsolutePath & ", Method = " & System.Reflection.MethodBase.GetCurrentMethod().Name
            Response.Redirect("/error/recordnotfound.aspx", False)
        Else
            For Each DR As DataRow In DT.Rows

                NoPasswords.Text = "15"
                IncludeAlphaSpecial.Checked = DR("PG_IncludeAlphaSpecial")
                MinLength.Text = DR("PG_MinLength").ToString
                MaxLength.Text = DR("PG_MaxLength").ToString
                LowerCaseChars.Checked = DR("PG_LowerCaseChars")
                UpperCaseChars.Checked = DR("PG_UpperCaseChars")
                NumberChars.Checked = DR("PG_NumericChars")
                IncludeHigherAlphaRatio.Checked = DR("PG_HigherAlphaRatio")
                IncludeAmbiguousChars.Checked = DR("PG_AmbiguousChars")
                PG_ExcludeChars.Text = DR("PG_ExcludeChars")
                IncludeSpecialChars.Checked = DR("PG_SpecialChars")
                SpecialChars.Text = DR("PG_SpecialCharsText").ToString
                IncludeBrackets.Checked = DR("PG_BracketChars")
                BracketChars.Text = DR("PG_BracketCharsText").ToString

                GeneratePattern.Checked = DR("PG_GeneratePattern")
                Pattern.Text = DR("PG_Pattern").ToString

                IncludeWordPhrases.Checked = DR("PG_IncludeWordPhrases")
                NumberOfWords.Text = DR("PG_NumberOfWords")
                MaxWordLength.Text = DR("PG_MaximumWordLength")
                PrefixAppend.SelectedValue = DR("PG_PrefixAppendWords")
                SeparateWords.SelectedValue = DR("PG_SeparateWordsWith")

                ' Alphanumeric and pattern modes are kept exclusive: when the stored alphanumeric
                ' flag is on, the pattern flag loaded just above is cleared and the pattern box
                ' disabled. The length validators follow the same switch, so MinLength and
                ' MaxLength are required and checked only while alphanumeric is on.
                If IncludeAlphaSpecial.Checked Then

                    MaxLength.Enabled = True
                    MinLength.Enabled = True
                    LowerCaseChars.Enabled = True
                    UpperCaseChars.Enabled = True
                    NumberChars.Enabled = True
                    IncludeHigherAlphaRatio.Enabled = True
                    IncludeAmbiguousChars.Enabled = True
                    IncludeSpecialChars.Enabled = True
                    SpecialChars.Enabled = True
                    IncludeBrackets.Enabled = True
                    BracketChars.Enabled = True
                    PG_ExcludeChars.Enabled = True
                    GeneratePattern.Checked = False
                    Pattern.Enabled = False

                    Me.AS_MinLength_ExpressionsValidator.Enabled = True
                    Me.AS_MaxLength_ExpressionValidator.Enabled = True
                    Me.AS_MinLength_RequiredFieldValidator.Enabled = True
                    Me.AS_MaxLength_RequiredFieldValidator.Enabled = True

                Else

                    ' With alphanumeric off, the pattern box is enabled whatever the stored
                    ' pattern flag was.
                    MaxLength.Enabled = False
                    MinLength.Enabled = False
                    LowerCaseChars.Enabled = False
                    UpperCaseChars.Enabled = False
                    NumberChars.Enabled = False
                    IncludeHigherAlphaRatio.Enabled = False
                    IncludeAmbiguousChars.Enabled = False
                    IncludeSpecialChars.Enabled = False
                    PG_ExcludeChars.Enabled = False
                    Pattern.Enabled = True

                    Me.AS_MinLength_ExpressionsValidator.Enabled = False
                    Me.AS_MaxLength_ExpressionValidator.Enabled = False
                    Me.AS_MinLength_RequiredFieldValidator.Enabled = False
                    Me.AS_MaxLength_RequiredFieldValidator.Enabled = False

                End If


                ' Word phrases are switched independently of the other two modes; their four
                ' inputs and four validators move as one group.
                If IncludeWordPhrases.Checked Then
                    NumberOfWords.Enabled = True
                    MaxWordLength.Enabled = True
                    PrefixAppend.Enabled = True
                    SeparateWords.Enabled = True

                    Me.WP_NumberWords_RegularExpressionValidator.Enabled = True
                    Me.WP_MaximumWords_RegularExpressionValidator.Enabled = True
                    Me.WP_NumberWords_RequiredFieldValidator.Enabled = True
                    Me.WP_MaximumWords_RequiredFieldValidator.Enabled = True

                Else
                    NumberOfWords.Enabled = False
                    MaxWordLength.Enabled = False
                    PrefixAppend.Enabled = False
                    SeparateWords.Enabled = False

                    Me.WP_NumberWords_RegularExpressionValidator.Enabled = False
                    Me.WP_MaximumWords_RegularExpressionValidator.Enabled = False
                    Me.WP_NumberWords_RequiredFieldValidator.Enabled = False
                    Me.WP_MaximumWords_RequiredFieldValidator.Enabled = False

                End If


            Next
        End If
        DT.Dispose()

    End Sub

    ''' <summary>
    ''' Widens nothing; sets the narrow layout and generates bare passwords.
    ''' </summary>
    Protected Sub GenerateButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles GenerateButton.Click

        ' Shows an alert and stops when none of the three modes is checked; Spell and Save repeat
        ' the same guard.
        If Not IncludeAlphaSpecial.Checked And Not IncludeWordPhrases.Checked And Not GeneratePattern.Checked Then
            RadAjaxManager1.Alert("You must first select at least one of the Alphanumeric, Patterns or Word Phrases options before you can continue.")
            Exit Sub
        End If

        ' SpellButton_Click sets wider values on the same four elements, so whichever button was
        ' used last decides the width.
        Me.RadMultiPage1.Width = "675"
        Me.RadTabStrip1.Width = "677"
        Me.RandomPasswords.Style("width") = "630px"
        Me.ButtonDiv.Style("width") = "677px"

        GenerateRandomPasswords(False)

    End Sub

    ''' <summary>
    ''' Same guard as GenerateButton_Click, followed by wider values for lines that also carry the
    ''' spelled-out form.
    ''' </summary>
    Protected Sub SpellButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SpellButton.Click

        If Not IncludeAlphaSpecial.Checked And Not IncludeWordPhrases.Checked And Not GeneratePattern.Checked Then
            RadAjaxManager1.Alert("You must first select at least one of the Alphanumeric, Patterns or Word Phrases options before you can continue.")
            Exit Sub
        End If

        Me.RadMultiPage1.Width = "885"
        Me.RadTabStrip1.Width = "887"
        Me.RandomPasswords.Style("width") = "850px"
        Me.ButtonDiv.Style("width") = "887px"

        ' True makes GenerateRandomPasswords append the spelled-out form after each password.
        GenerateRandomPasswords(True)

    End Sub

    ''' <summary>
    ''' Writes up to NoPasswords.Text passwords into RandomPasswords, one per line, then any retry
    ''' notice and the rejected list. StrPasswords holds the bare passwords seen so far so repeats
    ''' can be caught. A candidate matching the banned list is reported, not stored, and its slot is
    ''' not retried, so asking for 15 with 2 banned hits shows 13 passwords and two rejected lines.
    ''' </summary>
    Sub GenerateRandomPasswords(ByVal SpellAsWell As Boolean)

        Dim BadPasswordReturned As String
        Dim StrPasswords() As String
        Dim Message As String = ""
        Dim BadPasswordList As String = ""

        RandomPasswords.Text = ""

        ' The banned list is loaded once per run and only when this session value isn't "5"; the
        ' same test inside the loop decides whether candidates are checked, so the two stay in
        ' step.
        If Session("BadPasswordStrengthIndicator") <> "5" Then
            ReturnBadPasswordsArray()
        End If

        Dim GeneratedPassword As String = ""
        Dim UserFeedback As String = ""
        ' Duplicates thrown away so far; past 1000 the options can't make enough distinct passwords.
        Dim Retries As Integer = 0

        ' ReDim with upper bound N gives indices 0 to N and the loop fills 1 to N, so index 0
        ' stays Nothing. NoPasswords.Text is converted to a number both here and in the For.
        ReDim StrPasswords(NoPasswords.Text)
        For i As Integer = 1 To NoPasswords.Text
            ' Retries is never reset between slots, so the limit covers the whole run; because the
            ' test comes first, the loop ends before another Generate call once 1001 duplicates
            ' have been thrown away.
            If Retries > 1000 Then
                UserFeedback = "No more unique passwords could be generated with these settings." & vbCrLf
                Exit For
            End If

            ' Every option goes straight from the form, text boxes as their raw text, including
            ' inputs that are currently disabled.
            GeneratedPassword = Passwordstate.RandomPassword.Generate(IncludeAlphaSpecial.Checked, _
                                                         IncludeWordPhrases.Checked, _
                                                         MinLength.Text, _
                                                         MaxLength.Text, _
                                                         LowerCaseChars.Checked, _
                                                         UpperCaseChars.Checked, _
                                                         NumberChars.Checked, _
                                                         IncludeHigherAlphaRatio.Checked, _
                                                         IncludeAmbiguousChars.Checked, _
                                                         IncludeSpecialChars.Checked, _
                                                         SpecialChars.Text, _
                                                         IncludeBrackets.Checked, _
                                                         BracketChars.Text, _
                                                         NumberOfWords.Text, _
                                                         MaxWordLength.Text, _
                                                         PrefixAppend.SelectedValue, _
                                                         SeparateWords.SelectedValue, _
                                                         0, _
                                                         PG_ExcludeChars.Text, _
                                                         GeneratePattern.Checked, _
                                                         Pattern.Text)


            If Session("BadPasswordStrengthIndicator") <> "5" Then

                ' An empty return means no match; otherwise the candidate and the matched entry go
                ' to the rejected list and Continue For moves to the next slot without storing
                ' anything.
                BadPasswordReturned = CheckForBadPasswords(GeneratedPassword)
                If BadPasswordReturned <> "" Then
                    Message = "Bad Password match against '" & BadPasswordReturned & "' as set by your Security Administrators"
                    BadPasswordList = BadPasswordList & GeneratedPassword & " ---- " & Message & vbCrLf
                    Continue For
                Else
                    ' Array.IndexOf compares against the bare passwords stored so far; the spelled
                    ' line is built after storing, so spelling never affects duplicate detection.
                    If Array.IndexOf(StrPasswords, GeneratedPassword) = -1 Then
                        StrPasswords(i) = GeneratedPassword
                        ' From here GeneratedPassword holds the spelled line for display only; the
                        ' stored copy above stays bare.
                        If SpellAsWell Then GeneratedPassword = GeneratedPassword & "   " & Passwordstate.Password.SpeltOutPassword(GeneratedPassword)
                        Me.RandomPasswords.Text += GeneratedPassword & vbCrLf
                    Else
                        ' Stepping i back makes Next land on the same index again, so a duplicate
                        ' is thrown away and regenerated instead of using up a slot, until
                        ' Retries runs out.
                        Retries = Retries + 1
                        i = i - 1
                    End If
                End If
            Else
                ' Same store-or-retry steps as above, used when the banned list is skipped.
                If Array.IndexOf(StrPasswords, GeneratedPassword) = -1 Then
                    StrPasswords(i) = GeneratedPassword
                    If SpellAsWell Then GeneratedPassword = GeneratedPassword & "   " & Passwordstate.Password.SpeltOutPassword(GeneratedPassword)
                    Me.RandomPasswords.Text += GeneratedPassword & vbCrLf
                Else
                    Retries = Retries + 1
                    i = i - 1
                End If
            End If

        Next

        ' Output order is passwords, then the retry notice, then the rejected list; the blank line
        ' before the rejected list is added only when no notice already precedes it, since the
        ' notice ends with its own line break.
        If UserFeedback <> "" Then
            Me.RandomPasswords.Text += vbCrLf & UserFeedback
        End If

        If BadPasswordList <> "" Then
            If UserFeedback <> "" Then
                Me.RandomPasswords.Text += BadPasswordList
            Else
                Me.RandomPasswords.Text += vbCrLf & BadPasswordList
            End If
        End If

        ' Set the array to nothing, so that it is deallocated from memory.
        Erase StrPasswords

    End Sub

    ''' <summary>
    ''' Returns the banned entry that matched, or an empty string. The candidate is lowercased
    ''' first. When the session flag is False it must equal a list entry exactly, and the lowercased
    ''' candidate is returned; otherwise each entry is lowercased and searched for inside it,
    ''' longest first, and the first hit is returned as stored. For example, with entries
    ''' "password1" and "pass", "MyPassword1!" becomes "mypassword1!" and reports "password1".
    ''' </summary>
    Protected Function CheckForBadPasswords(strPassword As String) As String

        Dim BadPasswordReturned As String = ""

        strPassword = LCase(strPassword)

        If Session("UseRegExMatchingBadPasswords") = False Then

            If badPasswordsArray.IndexOf(strPassword) <> -1 Then
                BadPasswordReturned = strPassword
            End If

        Else

            ' Exit For keeps the first hit, which under the longest-first order is the longest
            ' matching entry.
            For Each BadPw As String In badPasswordsArray
                If strPassword.Contains(LCase(BadPw)) Then
                    BadPasswordReturned = BadPw
                    Exit For
                End If
            Next

        End If

        Return BadPasswordReturned

    End Function

    ''' <summary>
    ''' Appends every BadPassword row to badPasswordsArray using the named connection string from
    ''' configuration. Each call adds rows without clearing, and the Using block closes the
    ''' connection when reading ends.
    ''' </summary>
    Sub ReturnBadPasswordsArray()

        Using SQLConnection As New SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)

            SQLConnection.Open()

            ' order the list by length, so that the longer passwords are used first
            Dim StrSQL As String = "SELECT BadPassword FROM [BadPasswords] ORDER BY LEN(BadPassword) DESC"

            Dim SQLCmd As New SqlCommand(StrSQL, SQLConnection)
            Dim SDR As SqlDataReader = SQLCmd.ExecuteReader

            ' An empty table leaves the list empty, so every candidate then passes
            ' CheckForBadPasswords.
            If SDR.HasRows Then
                While SDR.Read
                    badPasswordsArray.Add(SDR("BadPassword").ToString)
                End While
            End If

        End Using

    End Sub

    ''' <summary>
    ''' Writes the form's current options back through UpdatePasswordGeneratorOptions after the same
    ''' all-modes-off guard used by the generate buttons. The argument order differs from the
    ''' Generate call: the bracket flag comes before the special and bracket character texts.
    ''' </summary>
    Protected Sub SaveButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveButton.Click

        If Not IncludeAlphaSpecial.Checked And Not IncludeWordPhrases.Checked And Not GeneratePattern.Checked Then
            RadAjaxManager1.Alert("You must first select at least one of the Alphanumeric, Patterns or Word Phrases options before you can continue.")
            Exit Sub
        End If

        Passwordstate.PasswordGenerator.UpdatePasswordGeneratorOptions( _
                                                         IncludeAlphaSpecial.Checked, _
                                                             IncludeWordPhrases.Checked, _
                                                             MinLength.Text, _
                                                             MaxLength.Text, _
                                                             LowerCaseChars.Checked, _
                                                             UpperCaseChars.Checked, _
                                                             NumberChars.Checked, _
                                                             IncludeHigherAlphaRatio.Checked, _
                                                             IncludeAmbiguousChars.Checked, _
                                                             IncludeSpecialChars.Checked, _
                                                             IncludeBrackets.Checked, _
                                                             SpecialChars.Text, _
                                                             BracketChars.Text, _
                                                             NumberOfWords.Text, _
                                                             MaxWordLength.Text, _
                                                             PrefixAppend.SelectedValue, _
                                                             SeparateWords.SelectedValue, _
                                                             PG_ExcludeChars.Text, _
                                                             GeneratePattern.Checked, _
                                                             Pattern.Text)

    End Sub

    ''' <summary>
    ''' Server-side toggle for the alphanumeric group. Checking it clears the pattern check box and
    ''' locks the pattern box, the same exclusive rule PopulateFields applies on load; unchecking
    ''' disables the group and opens the pattern box without checking GeneratePattern.
    ''' </summary>
    Protected Sub IncludeAlphaSpecial_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles IncludeAlphaSpecial.CheckedChanged

        If IncludeAlphaSpecial.Checked = True Then
            MaxLength.Enabled = True
            MinLength.Enabled = True
            LowerCaseChars.Enabled = True
            UpperCaseChars.Enabled = True
            NumberChars.Enabled = True
            IncludeHigherAlphaRatio.Enabled = True
            IncludeAmbiguousChars.Enabled = True
            IncludeSpecialChars.Enabled = True
            SpecialChars.Enabled = True
            IncludeBrackets.Enabled = True
            BracketChars.Enabled = True
            PG_ExcludeChars.Enabled = True
            GeneratePattern.Checked = False
            Pattern.Enabled = False
        Else
            MaxLength.Enabled = False
            MinLength.Enabled = False
            LowerCaseChars.Enabled = False
            UpperCaseChars.Enabled = False
            NumberChars.Enabled = False
            IncludeHigherAlphaRatio.Enabled = False
            IncludeAmbiguousChars.Enabled = False
            IncludeSpecialChars.Enabled = False
            SpecialChars.Enabled = False
            IncludeBrackets.Enabled = False
            BracketChars.Enabled = False
            PG_ExcludeChars.Enabled = False
            Pattern.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Mirror of IncludeAlphaSpecial_CheckedChanged: checking the pattern option clears the
    ''' alphanumeric check box and disables the alphanumeric inputs. Unchecking re-enables them,
    ''' special and bracket inputs included, and disables the pattern box, while IncludeAlphaSpecial
    ''' stays unchecked.
    ''' </summary>
    Protected Sub GeneratePattern_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles GeneratePattern.CheckedChanged

        If GeneratePattern.Checked Then
            MaxLength.Enabled = False
            MinLength.Enabled = False
            LowerCaseChars.Enabled = False
            UpperCaseChars.Enabled = False
            NumberChars.Enabled = False
            IncludeHigherAlphaRatio.Enabled = False
            IncludeAmbiguousChars.Enabled = False
            IncludeSpecialChars.Enabled = False
            PG_ExcludeChars.Enabled = False
            IncludeAlphaSpecial.Checked = False
            Pattern.Enabled = True
        Else
            MaxLength.Enabled = True
            MinLength.Enabled = True
            LowerCaseChars.Enabled = True
            UpperCaseChars.Enabled = True
            NumberChars.Enabled = True
            IncludeHigherAlphaRatio.Enabled = True
            IncludeAmbiguousChars.Enabled = True
            IncludeSpecialChars.Enabled = True
            SpecialChars.Enabled = True
            IncludeBrackets.Enabled = True
            BracketChars.Enabled = True
            PG_ExcludeChars.Enabled = True
            Pattern.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Switches only the word-phrase inputs; nothing here touches the other two modes' check boxes.
    ''' </summary>
    Protected Sub IncludeWordPhrases_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles IncludeWordPhrases.CheckedChanged

        If IncludeWordPhrases.Checked Then
            NumberOfWords.Enabled = True
            MaxWordLength.Enabled = True
            PrefixAppend.Enabled = True
            SeparateWords.Enabled = True
        Else
            NumberOfWords.Enabled = False
            MaxWordLength.Enabled = False
            PrefixAppend.Enabled = False
            SeparateWords.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Reloading options for the newly picked generator also resets the password count to 15 and
    ''' reapplies the enabled states and validators from the stored flags.
    ''' </summary>
    Protected Sub PasswordGeneratorComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As RadComboBoxSelectedIndexChangedEventArgs) Handles PasswordGeneratorComboBox.SelectedIndexChanged

        PopulateFields(PasswordGeneratorComboBox.SelectedValue)

    End Sub

End Class
