-- The site's tables and first rows. Personal generator options are a PasswordGenerators row
-- holding the user's UserID; the policies have none.
CREATE TABLE PasswordGenerators (
    PasswordGeneratorID INT NOT NULL PRIMARY KEY,
    UserID NVARCHAR(50) NULL,
    GeneratorName NVARCHAR(100) NOT NULL,
    GeneratorDescription NVARCHAR(255) NOT NULL,
    PG_IncludeAlphaSpecial BIT NOT NULL,
    PG_IncludeWordPhrases BIT NOT NULL,
    PG_MinLength INT NOT NULL,
    PG_MaxLength INT NOT NULL,
    PG_LowerCaseChars BIT NOT NULL,
    PG_UpperCaseChars BIT NOT NULL,
    PG_NumericChars BIT NOT NULL,
    PG_HigherAlphaRatio BIT NOT NULL,
    PG_AmbiguousChars BIT NOT NULL,
    PG_SpecialChars BIT NOT NULL,
    PG_BracketChars BIT NOT NULL,
    PG_SpecialCharsText NVARCHAR(100) NOT NULL,
    PG_BracketCharsText NVARCHAR(100) NOT NULL,
    PG_NumberOfWords INT NOT NULL,
    PG_MaximumWordLength INT NOT NULL,
    PG_PrefixAppendWords NVARCHAR(10) NOT NULL,
    PG_SeparateWordsWith NVARCHAR(5) NOT NULL,
    PG_ExcludeChars NVARCHAR(100) NOT NULL,
    PG_GeneratePattern BIT NOT NULL,
    PG_Pattern NVARCHAR(100) NOT NULL
);

INSERT INTO PasswordGenerators VALUES
    (1, NULL, 'Alphanumeric', '12 to 16 letters, digits and symbols', 1, 0, 12, 16, 1, 1, 1, 0, 0, 1, 0, '!@#$%^&*', '[]{}()', 3, 6, 'Prefix', '-', '', 0, ''),
    (2, NULL, 'Pattern', 'Upper case letter, four lower case letters, four digits and a symbol', 0, 0, 8, 12, 1, 1, 1, 0, 0, 1, 1, '!@#$%', '[]{}', 3, 6, 'Prefix', '-', '', 1, 'ullllnnnns'),
    (3, NULL, 'Word Phrases', 'Two short words appended to 8 letters and digits', 1, 1, 8, 8, 1, 1, 1, 1, 0, 0, 0, '!@#', '[]', 2, 5, 'Append', '.', 'xyz', 0, ''),
    (10, 'demo', 'My Personal Generator Options', '', 1, 0, 10, 14, 1, 1, 1, 0, 1, 0, 0, '!@#$', '()', 3, 6, 'Prefix', '_', '', 0, '');

CREATE TABLE UserAccounts (
    UserID NVARCHAR(50) NOT NULL PRIMARY KEY,
    DefaultPasswordGenerator INT NOT NULL,
    PreventPersonalGenerator BIT NOT NULL,
    PreventGeneratorChange BIT NOT NULL,
    BadPasswordStrengthIndicator INT NOT NULL,
    UseRegExMatchingBadPasswords BIT NOT NULL,
    PassiveNode BIT NOT NULL
);

INSERT INTO UserAccounts VALUES ('demo', 1, 0, 0, 3, 1, 0);

CREATE TABLE BadPasswords (
    BadPassword NVARCHAR(255) NOT NULL
);

INSERT INTO BadPasswords VALUES ('password'), ('qwerty'), ('letmein'), ('123456'), ('iloveyou'), ('monkey');
