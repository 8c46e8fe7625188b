Namespace Passwordstate

    Public Class RandomPassword

        Const LowerLetters As String = "abcdefghijklmnopqrstuvwxyz"
        Const UpperLetters As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
        Const Digits As String = "0123456789"
        ''' <summary>
        ''' These characters are removed from the alphanumeric pool unless IncludeAmbiguousChars is
        ''' set. Pattern codes draw from the full sets and ignore this.
        ''' </summary>
        Const AmbiguousChars As String = "Il1O0o"

        ''' <summary>
        ''' One shared generator serves every call. Draw takes four random bytes from it each time.
        ''' </summary>
        Shared ReadOnly Rng As New Security.Cryptography.RNGCryptoServiceProvider
        ''' <summary>
        ''' Read once, when the type is first used, with one word per line of App_Data/words.txt.
        ''' </summary>
        Shared ReadOnly Words() As String = IO.File.ReadAllLines(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "App_Data", "words.txt"))

        ''' <summary>
        ''' One password: an alphanumeric part, or else one made from Pattern, with or without
        ''' a word phrase before (Prefix) or after (Append) it; or the word phrase alone.
        ''' Reserved is passed as 0 and has no effect.
        ''' </summary>
        Public Shared Function Generate(ByVal IncludeAlphaSpecial As Boolean, ByVal IncludeWordPhrases As Boolean, _
                ByVal MinLength As Integer, ByVal MaxLength As Integer, ByVal LowerCaseChars As Boolean, _
                ByVal UpperCaseChars As Boolean, ByVal NumberChars As Boolean, ByVal HigherAlphaRatio As Boolean, _
                ByVal IncludeAmbiguousChars As Boolean, ByVal IncludeSpecialChars As Boolean, ByVal SpecialChars As String, _
                ByVal IncludeBrackets As Boolean, ByVal BracketChars As String, ByVal NumberOfWords As Integer, _
                ByVal MaxWordLength As Integer, ByVal PrefixAppend As String, ByVal SeparateWords As String, _
                ByVal Reserved As Integer, ByVal ExcludeChars As String, ByVal GeneratePattern As Boolean, _
                ByVal Pattern As String) As String

            ' Part stays empty when neither the alphanumeric part nor the pattern is chosen, which
            ' leaves the word phrase alone.
            Dim Part As String = ""

            ' The alphanumeric part wins when it is set: GeneratePattern and Pattern are then
            ' ignored.
            If IncludeAlphaSpecial Then
                Dim Letters As String = If(LowerCaseChars, LowerLetters, "") & If(UpperCaseChars, UpperLetters, "")
                Dim Others As String = If(NumberChars, Digits, "") & If(IncludeSpecialChars, SpecialChars, "") & If(IncludeBrackets, BracketChars, "")
                ' Letters stand twice in the pool when the higher ratio is asked for.
                Dim Pool As String = If(HigherAlphaRatio, Letters, "") & Letters & Others
                ' Drops every character in ExcludeChars, and the ambiguous ones unless they are
                ' allowed. If the pool ends up empty, Pick adds nothing, so the part comes out
                ' empty.
                Pool = New String(Pool.Where(Function(C) ExcludeChars.IndexOf(C) = -1 And _
                                                 (IncludeAmbiguousChars Or AmbiguousChars.IndexOf(C) = -1)).ToArray)
                ' The length is MinLength plus a draw from 0 to the spread. With Min 4 and Max 9,
                ' Draw(6) gives 0 to 5, so the length is 4 to 9. When MaxLength is below
                ' MinLength, Draw(1) gives 0 and the length is MinLength.
                For i As Integer = 1 To MinLength + Draw(Math.Max(MaxLength - MinLength, 0) + 1)
                    Part &= Pick(Pool)
                Next
            ElseIf GeneratePattern Then
                ' Each code letter becomes one random character of its set, and any other
                ' character is copied as it stands. For example, "ulnsb-x" gives something like
                ' "Qe4![-x".
                For Each C As Char In Pattern
                    Select Case C
                        Case "u"c : Part &= Pick(UpperLetters)
                        Case "l"c : Part &= Pick(LowerLetters)
                        Case "n"c : Part &= Pick(Digits)
                        Case "s"c : Part &= Pick(SpecialChars)
                        Case "b"c : Part &= Pick(BracketChars)
                        Case Else : Part &= C
                    End Select
                Next
            End If

            If IncludeWordPhrases Then
                ' Only words no longer than MaxWordLength are drawn, and a word may be drawn more
                ' than once.
                Dim Fitting() As String = Words.Where(Function(W) W.Length <= MaxWordLength).ToArray
                Dim Phrase As New List(Of String)
                For i As Integer = 1 To NumberOfWords
                    Phrase.Add(Fitting(Draw(Fitting.Length)))
                Next
                ' "Prefix" puts the words before the part by adding the part last; any other value
                ' puts the part first. With the words "cat" and "dog", the part "42" and the
                ' separator ".", the result is "cat.dog.42", or "42.cat.dog" when the part goes
                ' first.
                If Part <> "" And PrefixAppend = "Prefix" Then Phrase.Add(Part)
                If Part <> "" And PrefixAppend <> "Prefix" Then Phrase.Insert(0, Part)
                Part = String.Join(SeparateWords, Phrase)
            End If

            Return Part

        End Function

        ''' <summary>
        ''' A random number from 0 to Count - 1.
        ''' </summary>
        Shared Function Draw(ByVal Count As Integer) As Integer
            Dim Bytes(3) As Byte
            Rng.GetBytes(Bytes)
            ' The four bytes are read as an unsigned 32-bit number, and the remainder by Count
            ' keeps the result from 0 to Count - 1.
            Return BitConverter.ToUInt32(Bytes, 0) Mod Count
        End Function

        ''' <summary>
        ''' A random character of Chars, or nothing when Chars is empty.
        ''' </summary>
        Shared Function Pick(ByVal Chars As String) As String
            ' Chars(index) is a Char, which the If turns into a one-character String.
            Return If(Chars = "", "", Chars(Draw(Chars.Length)))
        End Function

    End Class

End Namespace
