''' <summary>The generator's rules and the spelling.</summary>
Public Class GeneratorTests

    Shared Function Generate(Optional Alpha As Boolean = True, Optional Min As Integer = 8, Optional Max As Integer = 8, Optional Upper As Boolean = True,
                             Optional Ratio As Boolean = False, Optional Ambiguous As Boolean = False, Optional Brackets As Boolean = False,
                             Optional Exclude As String = "", Optional UsePattern As Boolean = False, Optional Pattern As String = "",
                             Optional Words As Boolean = False, Optional Place As String = "Prefix") As String
        ' Fixes the other arguments: lower case, digits and the specials "!#" are always on, the
        ' brackets are "[]", the phrase has 2 words of at most 4 letters, the separator is ".",
        ' and Reserved is 0.
        Return RandomPassword.Generate(Alpha, Words, Min, Max, True, Upper, True, Ratio, Ambiguous, True, "!#", Brackets, "[]", 2, 4, Place, ".", 0, Exclude, UsePattern, Pattern)
    End Function

    Shared Function Many(Make As Func(Of String)) As String()
        ' 300 samples make each length and character from a small set very likely to turn up.
        Return Enumerable.Range(1, 300).Select(Function(i) Make()).ToArray
    End Function

    <Fact>
    Public Sub AlphanumericKeepsTheLengthsSetsAndExclusions()
        Dim Passwords() As String = Many(Function() Generate(Min:=4, Max:=9, Upper:=False, Exclude:="abc"))
        ' Besides the excluded "abc", upper case is off and the ambiguous "l", "o", "1" and "0"
        ' are removed, which leaves d-k, m, n, p-z, 2-9 and "!#".
        Assert.All(Passwords, Sub(P) Assert.Matches("^[d-kmnp-z2-9!#]{4,9}$", P))
        Assert.Equal({4, 5, 6, 7, 8, 9}, Passwords.Select(Function(P) P.Length).Distinct.OrderBy(Function(L) L))
        Dim Text As String = String.Concat(Many(Function() Generate(Ambiguous:=True, Brackets:=True)))
        Assert.All("Il1O0o[]", Sub(C) Assert.Contains(CStr(C), Text))
    End Sub

    <Fact>
    Public Sub HigherAlphaRatioRaisesTheShareOfLetters()
        ' 300 passwords of 8 characters give 2400 characters. Without the ratio, the pool has 48
        ' letters against 8 digits and 2 specials, so letters make up 48/58, about 0.83. With the
        ' ratio, the letters count twice, giving 96/106, about 0.91.
        Dim LetterShare = Function(Ratio As Boolean) String.Concat(Many(Function() Generate(Ratio:=Ratio))).Count(AddressOf Char.IsLetter) / 2400
        Assert.InRange(LetterShare(False), 0.78, 0.87)
        Assert.InRange(LetterShare(True), 0.87, 0.95)
    End Sub

    <Fact>
    Public Sub PatternGivesOneCharacterACodeAndAlphanumericWins()
        Assert.All(Many(Function() Generate(Alpha:=False, UsePattern:=True, Pattern:="ulnsb-x")), Sub(P) Assert.Matches("^[A-Z][a-z]\d[!#][\[\]]-x$", P))
        ' Alphanumeric is left on, so the pattern "u" is ignored and the length is the 8 from Min
        ' and Max.
        Assert.Equal(8, Generate(UsePattern:=True, Pattern:="u").Length)
    End Sub

    <Fact>
    Public Sub WordsGoBeforeOrAfterThePartOrStandAlone()
        Dim WordList() As String = File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "App_Data", "words.txt"))
        ' "Prefix" puts the two words first, so the digits come at index 2. "Append" puts the
        ' digits at index 0.
        Dim Prefixed() As String = Generate(Alpha:=False, UsePattern:=True, Pattern:="nn", Words:=True).Split("."c)
        Dim Appended() As String = Generate(Alpha:=False, UsePattern:=True, Pattern:="nn", Words:=True, Place:="Append").Split("."c)
        Dim Alone() As String = Generate(Alpha:=False, Words:=True).Split("."c)
        Assert.Matches("^\d\d$", Prefixed(2))
        Assert.Matches("^\d\d$", Appended(0))
        Assert.All({Prefixed(0), Prefixed(1), Appended(1), Appended(2), Alone(0), Alone(1)}, Sub(W) Assert.True(WordList.Contains(W) And W.Length <= 4, W))
        Assert.Equal(2, Alone.Length)
    End Sub

    <Fact>
    Public Sub SpellingNamesEachCharacter()
        ' "é" is not in a to z, nor a digit or a listed symbol, so it is kept as it is.
        Assert.Equal("alpha ZULU seven zero hash open-bracket é", Password.SpeltOutPassword("aZ70#[é"))
    End Sub

End Class
