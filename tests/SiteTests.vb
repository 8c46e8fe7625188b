''' <summary>What the page does, through the site as a browser uses it.</summary>
<Collection("Site")>
Public Class SiteTests

    ''' <summary>
    ''' Only the opening of the alert script is matched, so the rest of the message can change
    ''' without breaking the test that uses it.
    ''' </summary>
    Const Alert As String = "alert(""You must first select at least one"

    ''' <summary>
    ''' The site answers the first request by passing through the sign-in page and back, so the
    ''' browser returned here already holds a signed-in session.
    ''' </summary>
    Shared Function SignedIn() As Browser
        Dim Browser As New Browser
        Browser.Open("/default.aspx")
        Return Browser
    End Function

    ''' <summary>Signs in with one account value changed, which the session keeps; the database gets Seed back.</summary>
    Shared Function SignedInWith(Column As String, Value As Object, Seed As Object) As Browser
        ' The account value is written before the browser opens, because sign-in reads it into the
        ' session, and later reads go to the session rather than the database.
        Site.SetAccount(Column, Value)
        Try
            Return SignedIn()
        Finally
            ' Finally puts Seed back even if signing in throws, so other tests in the Site
            ' collection still find the seeded row.
            Site.SetAccount(Column, Seed)
        End Try
    End Function

    <Fact>
    Public Sub OpeningSignsInThenListsThePoliciesAndFillsTheDefault()
        Dim Browser As Browser = SignedIn()
        ' The two hops show the sign-in redirect and its return, in that order.
        Assert.Equal({"/default.aspx", "/signin.aspx", "/default.aspx"}, Browser.Visited)
        ' Four policy entries are listed, 0 to 3, in that order.
        Assert.Equal({"0", "1", "2", "3"}, Regex.Matches(Browser.Html, "<option value=""(\d+)""").Cast(Of Match).Select(Function(M) M.Groups(1).Value))
        Dim Fields As Dictionary(Of String, String) = Browser.Form()
        Assert.Equal("1", Fields("PasswordGeneratorComboBox"))
        ' Entry 1 is the alphanumeric generator, so its fields are the ones filled: 15 passwords
        ' of 12 to 16 characters with these specials.
        Assert.Equal({"15", "12", "16", "!@#$%^&*", "on"}, {Fields("NoPasswords"), Fields("MinLength"), Fields("MaxLength"), Fields("SpecialChars"), Fields("IncludeAlphaSpecial")})
        Assert.False(Fields.ContainsKey("GeneratePattern") Or Fields.ContainsKey("NumberOfWords"))
        ' An enabled Save is shown by the link having an href.
        Assert.Contains("href=", Browser.Tag("SaveButton"))
    End Sub

    <Fact>
    Public Sub SwitchingGeneratorReloadsItsOptions()
        Dim Browser As Browser = SignedIn()
        ' The first argument names the control that raised the postback, and the pairs after it
        ' set form fields.
        Browser.PostBack("PasswordGeneratorComboBox", "PasswordGeneratorComboBox", "2")
        Dim Fields As Dictionary(Of String, String) = Browser.Form()
        Assert.Equal({"on", "ullllnnnns"}, {Fields("GeneratePattern"), Fields("Pattern")})
        Assert.False(Fields.ContainsKey("IncludeAlphaSpecial") Or Fields.ContainsKey("MinLength"))
    End Sub

    <Fact>
    Public Sub GenerateListsDistinctPasswordsMadeFromTheOptionsOnScreen()
        Dim Browser As Browser = SignedIn()
        ' Nothing for IncludeSpecialChars unticks it, so only letters and digits may appear.
        Browser.PostBack("GenerateButton", "NoPasswords", "20", "MinLength", "5", "MaxLength", "6", "IncludeSpecialChars", Nothing)
        Dim Passwords() As String = Browser.Passwords()
        Assert.Equal(20, Passwords.Distinct.Count)
        ' The class leaves out l, o, I, O, 0 and 1, which the generator never uses.
        Assert.All(Passwords, Sub(P) Assert.Matches("^[a-kmnp-zA-HJ-NP-Z2-9]{5,6}$", P))
        ' With letters off and length 1, only the digits 2 to 9 remain, which is 8 passwords,
        ' fewer than requested. The generator stops with its message rather than repeating one.
        Browser.PostBack("GenerateButton", "LowerCaseChars", Nothing, "UpperCaseChars", Nothing, "MinLength", "1", "MaxLength", "1")
        Assert.Equal({"2", "3", "4", "5", "6", "7", "8", "9", "No more unique passwords could be generated with these settings."}, Browser.Passwords().OrderBy(Function(P) P))
    End Sub

    <Fact>
    Public Sub SpellFollowsEachPasswordWithItsSpelling()
        Dim Browser As Browser = SignedIn()
        Browser.PostBack("SpellButton")
        Assert.Equal(15, Browser.Passwords().Length)
        ' Each line is a password, three spaces, then its spelling, which must equal what
        ' Password.SpeltOutPassword gives for that password.
        Assert.All(Browser.Passwords(), Sub(Line) Assert.Equal(Password.SpeltOutPassword(Split(Line, "   ")(0)), Split(Line, "   ")(1)))
    End Sub

    <Fact>
    Public Sub BannedCandidatesAreReportedByContainedOrExactMatchUnlessTheCheckIsOff()
        Dim Contained As Browser = SignedIn()
        ' All three browsers are signed in before any postback, because each session keeps the
        ' value it was given while the database is reset.
        Dim Exact As Browser = SignedInWith("UseRegExMatchingBadPasswords", False, True)
        Dim Unchecked As Browser = SignedInWith("BadPasswordStrengthIndicator", 5, 3)
        For Each Browser As Browser In {Contained, Exact, Unchecked}
            Browser.PostBack("PasswordGeneratorComboBox", "PasswordGeneratorComboBox", "2")
        Next
        ' In the pattern, x, Q, w, e, r, t and y come through unchanged and the final n becomes
        ' one digit. The contained check matches 'Qwerty' against 'qwerty' regardless of case.
        Contained.PostBack("GenerateButton", "Pattern", "xQwertyn", "NoPasswords", "2")
        Assert.All(Contained.Passwords(), Sub(Line) Assert.Matches("^xQwerty\d ---- Bad Password match against 'qwerty' as set", Line))
        Exact.PostBack("GenerateButton", "Pattern", "qwerty", "NoPasswords", "1")
        Assert.Equal({"qwerty ---- Bad Password match against 'qwerty' as set by your Security Administrators"}, Exact.Passwords())
        ' With regex matching off, only an exact match is reported, so a candidate that merely
        ' contains qwerty passes.
        Exact.PostBack("GenerateButton", "Pattern", "xqwertyn", "NoPasswords", "1")
        Assert.Matches("^xqwerty\d$", Exact.Passwords().Single)
        ' With the indicator at 5, even an exact match comes back unreported.
        Unchecked.PostBack("GenerateButton", "Pattern", "qwerty", "NoPasswords", "1")
        Assert.Equal({"qwerty"}, Unchecked.Passwords())
    End Sub

    <Fact>
    Public Sub SaveWritesThePersonalOptionsThatThePersonalEntryShows()
        Dim Browser As Browser = SignedIn()
        ' Save stores the options on screen as the personal entry. Switching to entry 0 then shows
        ' them, with MaxLength left at its 16.
        Browser.PostBack("SaveButton", "MinLength", "9", "PG_ExcludeChars", "xyz")
        Browser.PostBack("PasswordGeneratorComboBox", "PasswordGeneratorComboBox", "0")
        Assert.Equal({"9", "16", "xyz"}, {Browser.Form()("MinLength"), Browser.Form()("MaxLength"), Browser.Form()("PG_ExcludeChars")})
    End Sub

    <Fact>
    Public Sub SessionFlagsHideOrDisableEntriesAndSave()
        ' With the personal generator prevented, entry 0 is not listed at all and Save is given
        ' the disabled link class.
        Dim Browser As Browser = SignedInWith("PreventPersonalGenerator", True, False)
        Assert.DoesNotContain("<option value=""0""", Browser.Html)
        Assert.Contains("stLink2_Disabled", Browser.Tag("SaveButton"))
        Browser = SignedInWith("PreventGeneratorChange", True, False)
        ' With changes prevented, every entry except the current entry 1 is disabled.
        Assert.Equal({"0", "2", "3"}, Regex.Matches(Browser.Html, "<option value=""(\d+)""[^>]* disabled").Cast(Of Match).Select(Function(M) M.Groups(1).Value))
        Browser = SignedInWith("PassiveNode", True, False)
        Assert.Contains("<option value=""0""", Browser.Html)
        Assert.DoesNotContain("href=", Browser.Tag("SaveButton"))
    End Sub

    <Fact>
    Public Sub ALookupWithNoRowReachesTheErrorPage()
        ' Generator 99 has no row, so the page lands on the not-found error page, which names the
        ' page and the method.
        Dim Browser As Browser = SignedInWith("DefaultPasswordGenerator", 99, 1)
        Assert.Equal("/error/recordnotfound.aspx", Browser.Url.AbsolutePath)
        Assert.Contains("Page = /default.aspx, Method = PopulateFields", Browser.Html)
    End Sub

    <Fact>
    Public Sub ModeSwitchesPostBackAndKeepAlphanumericAndPatternApart()
        Dim Browser As Browser = SignedIn()
        Assert.All({"IncludeAlphaSpecial", "GeneratePattern", "IncludeWordPhrases"}, Sub(Id) Assert.Contains("__doPostBack", Browser.Tag(Id)))
        ' Unticking the alphanumeric mode disables its length fields.
        Browser.PostBack("IncludeAlphaSpecial", "IncludeAlphaSpecial", Nothing)
        Assert.Contains("disabled", Browser.Tag("MinLength"))
        Browser.PostBack("GeneratePattern", "GeneratePattern", "on", "Pattern", "nnnn")
        Assert.Equal("nnnn", Browser.Form()("Pattern"))
        ' Ticking alphanumeric drops the pattern mode and its field, because the two modes are
        ' never on together.
        Browser.PostBack("IncludeAlphaSpecial", "IncludeAlphaSpecial", "on")
        Assert.False(Browser.Form().ContainsKey("GeneratePattern") Or Browser.Form().ContainsKey("Pattern"))
        Assert.True(Browser.Form().ContainsKey("MinLength"))
        Browser.PostBack("IncludeWordPhrases", "IncludeWordPhrases", "on")
        Assert.True(Browser.Form().ContainsKey("NumberOfWords"))
    End Sub

    <Fact>
    Public Sub WithNoModeOnTheButtonsOnlyAlert()
        Dim Browser As Browser = SignedIn()
        For Each Button As String In {"SaveButton", "GenerateButton", "SpellButton"}
            ' With every mode unticked, each button only raises the alert and produces no
            ' passwords.
            Browser.PostBack(Button, "IncludeAlphaSpecial", Nothing, "MinLength", "7")
            Assert.Contains(Alert, Browser.Html)
            Assert.Empty(Browser.Passwords())
        Next
        Browser.PostBack("PasswordGeneratorComboBox", "PasswordGeneratorComboBox", "0")
        ' Save did not store the 7, so the personal entry keeps its earlier length.
        Assert.NotEqual("7", Browser.Form()("MinLength"))
    End Sub

End Class
