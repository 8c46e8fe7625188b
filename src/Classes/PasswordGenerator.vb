Namespace Passwordstate

    ''' <summary>
    ''' The generator policies, and the signed-in user's personal options, which are kept as a
    ''' PasswordGenerators row holding that user's UserID.
    ''' </summary>
    Public Class PasswordGenerator

        ''' <summary>
        ''' UpdatePasswordGeneratorOptions pairs these columns with its values by position, so the
        ''' order here must match the order of that method's Values array.
        ''' </summary>
        Const OptionColumns As String = "PG_IncludeAlphaSpecial, PG_IncludeWordPhrases, PG_MinLength, PG_MaxLength, " & _
            "PG_LowerCaseChars, PG_UpperCaseChars, PG_NumericChars, PG_HigherAlphaRatio, PG_AmbiguousChars, " & _
            "PG_SpecialChars, PG_BracketChars, PG_SpecialCharsText, PG_BracketCharsText, PG_NumberOfWords, " & _
            "PG_MaximumWordLength, PG_PrefixAppendWords, PG_SeparateWordsWith, PG_ExcludeChars, PG_GeneratePattern, PG_Pattern"

        ''' <summary>
        ''' The policies whose name holds Fields(0); an empty text lists them all.
        ''' </summary>
        Public Shared Function QueryPasswordGenerators(ByVal Fields() As String) As DataTable

            ' The pattern wraps the text in "%", so "web" matches any name that contains it, and
            ' an empty text matches every name that is not null. A "%" or "_" typed by the user
            ' also acts as a wildcard. Only policy rows are listed, because the rows with a UserID
            ' hold personal options.
            Return Common.Query("SELECT PasswordGeneratorID, GeneratorName, GeneratorDescription FROM PasswordGenerators " & _
                                "WHERE UserID IS NULL AND GeneratorName LIKE @GeneratorName ORDER BY PasswordGeneratorID", _
                                New SqlParameter("@GeneratorName", "%" & Fields(0) & "%"))

        End Function

        ''' <summary>
        ''' The options of one policy; ID 0 stands for the signed-in user's personal options.
        ''' </summary>
        Public Shared Function QueryPasswordGeneratorOptions(ByVal PasswordGeneratorID As Integer) As DataTable

            ' The signed-in user's row is found through the session's UserID. If the user has no
            ' personal row, the table comes back empty.
            If PasswordGeneratorID = 0 Then
                Return Common.Query("SELECT " & OptionColumns & " FROM PasswordGenerators WHERE UserID = @UserID", _
                                    New SqlParameter("@UserID", HttpContext.Current.Session("UserID")))
            End If
            ' The UserID IS NULL test keeps a policy ID from ever selecting a personal row.
            Return Common.Query("SELECT " & OptionColumns & " FROM PasswordGenerators WHERE UserID IS NULL AND PasswordGeneratorID = @PasswordGeneratorID", _
                                New SqlParameter("@PasswordGeneratorID", PasswordGeneratorID))

        End Function

        ''' <summary>
        ''' Writes the signed-in user's personal options; the parameters follow OptionColumns.
        ''' </summary>
        Public Shared Sub UpdatePasswordGeneratorOptions(ByVal IncludeAlphaSpecial As Boolean, ByVal IncludeWordPhrases As Boolean, _
                ByVal MinLength As Integer, ByVal MaxLength As Integer, ByVal LowerCaseChars As Boolean, ByVal UpperCaseChars As Boolean, _
                ByVal NumericChars As Boolean, ByVal HigherAlphaRatio As Boolean, ByVal AmbiguousChars As Boolean, _
                ByVal SpecialChars As Boolean, ByVal BracketChars As Boolean, ByVal SpecialCharsText As String, _
                ByVal BracketCharsText As String, ByVal NumberOfWords As Integer, ByVal MaximumWordLength As Integer, _
                ByVal PrefixAppendWords As String, ByVal SeparateWordsWith As String, ByVal ExcludeChars As String, _
                ByVal GeneratePattern As Boolean, ByVal Pattern As String)

            ' The order of these values follows OptionColumns, so Values(i) is written to column
            ' i.
            Dim Values() As Object = {IncludeAlphaSpecial, IncludeWordPhrases, MinLength, MaxLength, LowerCaseChars, UpperCaseChars, _
                NumericChars, HigherAlphaRatio, AmbiguousChars, SpecialChars, BracketChars, SpecialCharsText, BracketCharsText, _
                NumberOfWords, MaximumWordLength, PrefixAppendWords, SeparateWordsWith, ExcludeChars, GeneratePattern, Pattern}
            ' Splitting at commas and trimming leaves bare column names, such as "PG_MinLength".
            Dim Columns() As String = OptionColumns.Split(","c).Select(Function(C) C.Trim).ToArray

            ' Builds "PG_IncludeAlphaSpecial = @PG_IncludeAlphaSpecial, ...", with each parameter
            ' named after its column and given Values of the same index. The @UserID parameter
            ' goes last. The statement changes only a row that already exists and adds none.
            Common.Query("UPDATE PasswordGenerators SET " & String.Join(", ", Columns.Select(Function(C) C & " = @" & C)) & " WHERE UserID = @UserID", _
                         Columns.Select(Function(C, i) New SqlParameter("@" & C, Values(i))) _
                                .Concat({New SqlParameter("@UserID", HttpContext.Current.Session("UserID"))}).ToArray)

        End Sub

    End Class

End Namespace
