''' <summary>
''' Holds the searchable help content: sections of headed paragraphs grouped into topics, with text
''' normalization and tokenizing shared by filtering and ranking. Each topic normalizes its title,
''' keywords and full text once at construction; Matches then requires every query token to appear
''' in that text, and Rank scores tokens by where they occur.
''' </summary>
Friend NotInheritable Class HelpSection

    Public ReadOnly Heading As String, Paragraphs() As String

    Public Sub New(ByVal heading As String, ParamArray paragraphs() As String)
        Me.Heading = heading
        Me.Paragraphs = paragraphs
    End Sub

End Class

Friend NotInheritable Class LegacyHelpTopic
    Public ReadOnly Key As String, Title As String, Category As String, Summary As String, Keywords As String, Sections() As HelpSection
    ''' <summary>
    ''' Starts as an empty array and is never set by the constructor, so callers assign it after
    ''' construction.
    ''' </summary>
    Public RelatedKeys As String() = {}
    Private ReadOnly searchable As String
    Private ReadOnly rankedTitle As String
    Private ReadOnly rankedKeywords As String

    Public Sub New(ByVal key As String, ByVal title As String, ByVal category As String, ByVal summary As String, ByVal keywords As String, ParamArray sections() As HelpSection)
        Me.Key = key
        Me.Title = title
        Me.Category = category
        Me.Summary = summary
        Me.Keywords = keywords
        Me.Sections = sections
        rankedTitle = HelpSearchText.Normalize(title)
        rankedKeywords = HelpSearchText.Normalize(keywords)
        ' Paragraphs reads Sections, so Sections must be assigned before this line.
        searchable = HelpSearchText.Normalize(title & " " & category & " " & summary & " " & keywords & " " & String.Join(" ", Me.Paragraphs))
    End Sub

    Public ReadOnly Property Paragraphs() As String()
        Get
            ' Each section's heading comes before its paragraphs, so headings are searchable too.
            Return Sections.SelectMany(Function(section) {section.Heading}.Concat(section.Paragraphs)).ToArray()
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Title
    End Function

    Public Function Matches(ByVal query As String) As Boolean
        ' An empty or punctuation-only query has no tokens, and All over no tokens is True, so it
        ' matches every topic.
        Return HelpSearchText.Tokens(query).All(Function(term) searchable.Contains(term))
    End Function

    Public Function Rank(ByVal query As String) As Integer
        ' Each token scores 12 when found in the title, otherwise 7 when found in the keywords,
        ' otherwise 1, even if it appears nowhere. For example, "grid export" with only GRID in
        ' the title scores 13.
        Return HelpSearchText.Tokens(query).Sum(Function(term)
                                                     If rankedTitle.Contains(term) Then Return 12
                                                     If rankedKeywords.Contains(term) Then Return 7
                                                     Return 1
                                                 End Function)
    End Function

End Class

Friend Module HelpSearchText

    Friend Function Normalize(ByVal value As String) As String
        Dim builder As New System.Text.StringBuilder
        ' Decomposing to FormD and dropping nonspacing marks strips accents before uppercasing, so
        ' "Configuración" becomes "CONFIGURACION". Nothing is treated as an empty string.
        For Each ch In If(value, "").Normalize(System.Text.NormalizationForm.FormD)
            If Globalization.CharUnicodeInfo.GetUnicodeCategory(ch) <> Globalization.UnicodeCategory.NonSpacingMark Then builder.Append(Char.ToUpperInvariant(ch))
        Next
        Return builder.ToString().Normalize(System.Text.NormalizationForm.FormC)
    End Function

    Friend Function Tokens(ByVal value As String) As String()
        Dim matches = System.Text.RegularExpressions.Regex.Matches(Normalize(value), "[\p{L}\p{Nd}]+")
        ' Duplicates are removed, so a repeated word does not add to Rank twice.
        Return matches.Cast(Of System.Text.RegularExpressions.Match)().Select(Function(item) item.Value).Distinct(StringComparer.Ordinal).ToArray()
    End Function

End Module
