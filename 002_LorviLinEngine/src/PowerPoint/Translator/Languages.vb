Imports System.ComponentModel

Namespace PowerPoint.Translator

    ''' <summary>
    ''' All the languages which are supported by the translator service.
    ''' <br>
    ''' <para>The language code can be found on <see href="https://www.deepl.com/language-admin">the DeepL language admin</see>.</para>
    ''' </br>
    ''' </summary>
    Public Enum Languages
        ''' <summary>
        ''' Each Description holds the language's code, which differs from the member name. Read the
        ''' code through the attribute. Member order sets the numeric values, so inserting a
        ''' language renumbers every later member.
        ''' </summary>
        <Description("BG")> Bulgarian '// BULGARIAN, BULGARIA
        <Description("ZH")> Chinese '// CHINESE
        <Description("CS")> Czech '// CZECH, CZECH REPUBLIC
        <Description("DA")> Danish '// DANISH, DENMARK
        <Description("NL")> Dutch '// DUTCH, NETHERLANDS
        <Description("EN")> English '// ENGLISH
        <Description("ET")> Estonian '// ESTONIAN, ESTONIA
        <Description("FI")> Finnish '// FINNISH, FINLAND
        <Description("FR")> French '// FRENCH, FRANCE
        <Description("DE")> German '// GERMAN
        <Description("EL")> Greek '// GREEK
        <Description("HU")> Hungarian '// HUNGARIAN, HUNGARY
        <Description("IT")> Italian '// ITALIAN
        <Description("JA")> Japanese '// JAPANESE
        <Description("LV")> Latvian '// LATVIAN, LATVIA
        <Description("LT")> Lithuanian '// LITHUANIAN, LITHUANIA
        ''' <summary>
        ''' Codes are two letters with no regional part, for example PT rather than a country form.
        ''' </summary>
        <Description("PL")> Polish
        <Description("PT")> Portuguese
        <Description("RO")> Romanian '// ROMANIAN, ROMANIA
        <Description("RU")> Russian '// RUSSIAN, RUSSIA
        <Description("SK")> Slovak '// SLOVAK, SLOVAKIA
        <Description("SL")> Slovenian '// SLOVENIAN, SLOVENIA
        <Description("ES")> Spanish '// SPANISH, SPAIN
        <Description("SV")> Swedish '// SWEDISH, SWEDEN
    End Enum
End Namespace
