<%@ Page AutoEventWireup="false" Inherits="passwords_generate_default" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>Generate Passwords</title>
    <asp:Literal ID="litHead" runat="server" />
</head>
<body>
<form id="form1" runat="server">
<telerik:RadScriptManager ID="RadScriptManager1" runat="server" />
<telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />
<telerik:RadCodeBlock ID="RadCodeBlock" runat="server">
    <script type="text/javascript">
        function selectAllPasswords() { document.getElementById('RandomPasswords').select(); }
    </script>
</telerik:RadCodeBlock>
<telerik:RadAjaxPanel ID="MainPanel" runat="server">
    <h2><asp:Image ID="Image2" runat="server" AlternateText="" Visible="false" />Generate Passwords</h2>
    <p>Password Generator: <telerik:RadComboBox ID="PasswordGeneratorComboBox" runat="server" AutoPostBack="true" /></p>
    <telerik:RadTabStrip ID="RadTabStrip1" runat="server" Width="677">
        <b>Generate Passwords | Alphanumerics &amp; Special Characters | Word Phrases</b>
    </telerik:RadTabStrip>
    <telerik:RadMultiPage ID="RadMultiPage1" runat="server" Width="675">
        <telerik:RadPageView ID="GeneratePasswordsPage" runat="server">
            Number of passwords: <asp:TextBox ID="NoPasswords" runat="server" Columns="3" />
            <asp:RequiredFieldValidator ID="NumberPasswords_RequiredFieldValidator" runat="server" ControlToValidate="NoPasswords" Text="*" ErrorMessage="Enter the number of passwords." />
            <asp:RegularExpressionValidator ID="NumberPasswords_ExpressionValidator" runat="server" ControlToValidate="NoPasswords" ValidationExpression="\d{1,3}" Text="*" ErrorMessage="The number of passwords must be a whole number." />
            <asp:LinkButton ID="GenerateButton" runat="server" CssClass="stLink2" Text="Generate" />
            <asp:LinkButton ID="SpellButton" runat="server" CssClass="stLink2" Text="Spell" />
            <asp:LinkButton ID="SelectAllButton" runat="server" CssClass="stLink2" Text="Select All" CausesValidation="false" OnClientClick="selectAllPasswords(); return false;" />
            <br /><asp:TextBox ID="RandomPasswords" runat="server" TextMode="MultiLine" Style="width: 630px" />
        </telerik:RadPageView>
        <telerik:RadPageView ID="AlphaSpecPage" runat="server">
            <hr /><asp:CheckBox ID="IncludeAlphaSpecial" runat="server" AutoPostBack="true" Text="Include Alphanumerics &amp; Special Characters" /><br />
            Minimum length: <asp:TextBox ID="MinLength" runat="server" Columns="3" />
            <asp:RequiredFieldValidator ID="AS_MinLength_RequiredFieldValidator" runat="server" ControlToValidate="MinLength" Text="*" ErrorMessage="Enter the minimum length." />
            <asp:RegularExpressionValidator ID="AS_MinLength_ExpressionsValidator" runat="server" ControlToValidate="MinLength" ValidationExpression="\d{1,3}" Text="*" ErrorMessage="The minimum length must be a whole number." />
            Maximum length: <asp:TextBox ID="MaxLength" runat="server" Columns="3" />
            <asp:RequiredFieldValidator ID="AS_MaxLength_RequiredFieldValidator" runat="server" ControlToValidate="MaxLength" Text="*" ErrorMessage="Enter the maximum length." />
            <asp:RegularExpressionValidator ID="AS_MaxLength_ExpressionValidator" runat="server" ControlToValidate="MaxLength" ValidationExpression="\d{1,3}" Text="*" ErrorMessage="The maximum length must be a whole number." /><br />
            <asp:CheckBox ID="LowerCaseChars" runat="server" Text="Lower case" />
            <asp:CheckBox ID="UpperCaseChars" runat="server" Text="Upper case" />
            <asp:CheckBox ID="NumberChars" runat="server" Text="Numbers" />
            <asp:CheckBox ID="IncludeHigherAlphaRatio" runat="server" Text="Higher ratio of letters" />
            <asp:CheckBox ID="IncludeAmbiguousChars" runat="server" Text="Ambiguous characters" /><br />
            Exclude characters: <asp:TextBox ID="PG_ExcludeChars" runat="server" /><br />
            <asp:CheckBox ID="IncludeSpecialChars" runat="server" Text="Special characters" /> <asp:TextBox ID="SpecialChars" runat="server" /><br />
            <asp:CheckBox ID="IncludeBrackets" runat="server" Text="Brackets" /> <asp:TextBox ID="BracketChars" runat="server" /><br />
            <asp:CheckBox ID="GeneratePattern" runat="server" AutoPostBack="true" Text="Generate from pattern (u, l, n, s, b)" /> <asp:TextBox ID="Pattern" runat="server" />
        </telerik:RadPageView>
        <telerik:RadPageView ID="WordPhrasePage" runat="server">
            <hr /><asp:CheckBox ID="IncludeWordPhrases" runat="server" AutoPostBack="true" Text="Include Word Phrases" /><br />
            Number of words: <asp:TextBox ID="NumberOfWords" runat="server" Columns="3" />
            <asp:RequiredFieldValidator ID="WP_NumberWords_RequiredFieldValidator" runat="server" ControlToValidate="NumberOfWords" Text="*" ErrorMessage="Enter the number of words." />
            <asp:RegularExpressionValidator ID="WP_NumberWords_RegularExpressionValidator" runat="server" ControlToValidate="NumberOfWords" ValidationExpression="\d{1,2}" Text="*" ErrorMessage="The number of words must be a whole number." />
            Maximum word length: <asp:TextBox ID="MaxWordLength" runat="server" Columns="3" />
            <asp:RequiredFieldValidator ID="WP_MaximumWords_RequiredFieldValidator" runat="server" ControlToValidate="MaxWordLength" Text="*" ErrorMessage="Enter the maximum word length." />
            <asp:RegularExpressionValidator ID="WP_MaximumWords_RegularExpressionValidator" runat="server" ControlToValidate="MaxWordLength" ValidationExpression="\d{1,2}" Text="*" ErrorMessage="The maximum word length must be a whole number." />
            <asp:RadioButtonList ID="PrefixAppend" runat="server" RepeatLayout="Flow" RepeatDirection="Horizontal">
                <asp:ListItem Value="Prefix" /><asp:ListItem Value="Append" />
            </asp:RadioButtonList>
            <br />Separate words with:
            <asp:RadioButtonList ID="SeparateWords" runat="server" RepeatLayout="Flow" RepeatDirection="Horizontal">
                <asp:ListItem Value="-" /><asp:ListItem Value="_" /><asp:ListItem Value="." /><asp:ListItem Value="+" />
            </asp:RadioButtonList>
        </telerik:RadPageView>
    </telerik:RadMultiPage>
    <div id="ButtonDiv" runat="server" style="width: 677px">
        <asp:LinkButton ID="SaveButton" runat="server" CssClass="stLink2" Text="Save as My Personal Generator Options" />
    </div>
    <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
</telerik:RadAjaxPanel>
</form>
</body>
</html>
