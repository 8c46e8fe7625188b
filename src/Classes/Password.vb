Namespace Passwordstate

    ''' <summary>
    ''' Spells a password out character by character. Each letter, digit or symbol is looked up by
    ''' its position in a fixed alphabet, in Digits, or in Symbols, and the matching name is taken
    ''' from the parallel name array.
    ''' </summary>
    Public Class Password

        ''' <summary>
        ''' Holds 26 names in alphabet order, so index 0 is "alpha" and index 25 is "zulu". Split
        ''' with no separator breaks the text at spaces.
        ''' </summary>
        Shared ReadOnly LetterNames() As String = Split("alpha bravo charlie delta echo foxtrot golf hotel india juliett kilo lima mike " & _
            "november oscar papa quebec romeo sierra tango uniform victor whiskey x-ray yankee zulu")
        Shared ReadOnly DigitNames() As String = Split("zero one two three four five six seven eight nine")
        ''' <summary>
        ''' SymbolNames has one name for each character here, in the same order, so index 0 is "!"
        ''' and "exclamation", and the last index is the space and "space".
        ''' </summary>
        Const Symbols As String = "!@#$%^&*()-_=+[]{};:'"",.<>/?\|`~ "
        Shared ReadOnly SymbolNames() As String = Split("exclamation at hash dollar percent caret ampersand asterisk " & _
            "open-parenthesis close-parenthesis hyphen underscore equals plus open-bracket close-bracket open-brace " & _
            "close-brace semicolon colon apostrophe quote comma period less-than greater-than slash question " & _
            "backslash pipe backtick tilde space")

        ''' <summary>
        ''' Spells each character out, separated by spaces: letters as phonetic words, in capitals
        ''' for upper case, digits and symbols by their names; any other character stays as it is.
        ''' </summary>
        Public Shared Function SpeltOutPassword(ByVal Password As String) As String

            Dim Spelt As New List(Of String)
            For Each C As Char In Password
                ' Upper and lower case share one index, so "Z" and "z" both give 25. A letter
                ' outside a to z, such as "é", gives -1 and drops through to the later tests.
                Dim Letter As Integer = "abcdefghijklmnopqrstuvwxyz".IndexOf(Char.ToLowerInvariant(C))
                If Letter <> -1 Then
                    Spelt.Add(If(Char.IsUpper(C), UCase(LetterNames(Letter)), LetterNames(Letter)))
                ElseIf C >= "0"c And C <= "9"c Then
                    ' Subtracting the code of "0" turns a digit into its index, so "7" gives 7 and
                    ' the name "seven".
                    Spelt.Add(DigitNames(AscW(C) - AscW("0"c)))
                ElseIf Symbols.IndexOf(C) <> -1 Then
                    Spelt.Add(SymbolNames(Symbols.IndexOf(C)))
                Else
                    ' An unknown character is added to the list unchanged, so "é" comes out as
                    ' "é".
                    Spelt.Add(C)
                End If
            Next
            Return String.Join(" ", Spelt)

        End Function

    End Class

End Namespace
