' Builds, in its constructor, the full set of token rules the ActiproSoftware DynamicLexer uses to
' split JavaScript text into classified tokens for an editor. The default state holds an ordered
' list of pattern groups for whitespace, delimiters, keywords, built-in object names, identifiers,
' operators, prompt placeholders and numbers. Each of those groups has a token id from 1 to 132
' and a classification taken from the supplied provider. Four child states, for double-quoted
' strings, single-quoted strings, line comments and block comments, are linked to the default
' state, and each has one scope whose start and end groups move the lexer into and out of it.
' Inside a child state, a text group and, where needed, an escape or line-break group take ids 133
' to 147, and the state's default token id repeats its text group's id. All configuration happens
' once, at construction, so the order of the Add calls is the order in which groups and states are
' registered.
Imports System
Imports System.CodeDom.Compiler
Imports ActiproSoftware.Text
Imports ActiproSoftware.Text.Lexing.Implementation

Namespace JavaScript.Language
	''' <summary>
	''' GeneratedCode marks this class as tool-produced for code-analysis tools. Changes made here
	''' apply only to this class as shown.
	''' </summary>
	<GeneratedCode("LanguageDesigner", "16.1.633.0")> _
	Public Class JavaScriptLexer
		Inherits DynamicLexer
		''' <summary>
		''' Instantiates a new JavaScriptLexer object.
		''' </summary>
		Public Sub New(classificationTypeProvider As IJavaScriptClassificationTypeProvider)
			' Every classified pattern group below reads a classification from this provider.
			' Checking up front makes a missing provider fail at once with a clear argument name,
			' instead of partway through building the states.
			If classificationTypeProvider Is Nothing Then Throw New ArgumentNullException(NameOf(classificationTypeProvider))

			' The With block only registers the states. Nothing is attached to them until the
			' lookups further down fetch them back by name.
			With LexicalStates
				' The default state takes id 1, and the four states added below take 2 to 5. Id
				' has to be set through LexicalStateBase, hence the cast. Keep the ids unique when
				' adding a state.
				DirectCast(DefaultLexicalState, LexicalStateBase).Id = 1
				' PrimaryString, id 2, is the double-quoted string state. It is created empty here
				' and gets its classification, default token and scope only near the end of the
				' constructor, after every default-state group has been added.
				.Add(New DynamicLexicalState(2, "PrimaryString"))
				' AlternateString, id 3, is the single-quoted string state. It is set up the same
				' way as PrimaryString, but with an apostrophe as its delimiter.
				.Add(New DynamicLexicalState(3, "AlternateString"))
				' SingleLineComment, id 4, holds text from a double slash to the end of the line.
				.Add(New DynamicLexicalState(4, "SingleLineComment"))
				' MultiLineComment, id 5, is the only child state whose end delimiter is not a
				' line break, so it is the only one that can span several lines.
				.Add(New DynamicLexicalState(5, "MultiLineComment"))
			End With

			' These three variables are reused for every state, scope and group in turn. Each
			' object is handed to its owner before the variable is pointed at the next one.
			Dim dynamicLexicalState As DynamicLexicalState = Nothing
			' Only the four child states use this variable. The default state gets no scope of its
			' own, because it is never entered through a delimiter.
			Dim dynamicLexicalScope As DynamicLexicalScope = Nothing
			Dim dynamicLexicalPatternGroup As DynamicLexicalPatternGroup = Nothing

			' This code relies on the default state being registered under the key "Default". The
			' child states are looked up by the names given when they were added above, so a
			' renamed state must be renamed in both places.
			dynamicLexicalState = LexicalStates.Item("Default")
			' Linking a child state is what lets its scope's start delimiter be recognised from
			' the default state. Without this link a double quote would fall through to the
			' default state's own groups, and none of them matches it.
			dynamicLexicalState.ChildLexicalStates.Add(LexicalStates.Item("PrimaryString"))
			' An apostrophe likewise has no group of its own in the default state, so this link is
			' its only route to a token.
			dynamicLexicalState.ChildLexicalStates.Add(LexicalStates.Item("AlternateString"))
			' A line comment starts with two slashes, and a slash is also the first character of
			' the OperatorDivision and OperatorDivisionAssignment groups. The two-character start
			' pattern is what tells a comment apart from division.
			dynamicLexicalState.ChildLexicalStates.Add(LexicalStates.Item("SingleLineComment"))
			' Block comments start with a slash and an asterisk. Comment starts are recognised
			' only from the default state, because the string states have no child states, so "//"
			' typed inside a string stays string text.
			dynamicLexicalState.ChildLexicalStates.Add(LexicalStates.Item("MultiLineComment"))
			' Whitespace, line breaks included, gets no classification and so keeps the editor's
			' plain text colour. A run of any length is one token.
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Regex, "Whitespace", Nothing)
			' Token ids across all groups run from 1 to 147 without gaps, one per group. Only the
			' state default ids set near the end reuse a number, and they do so on purpose. Code
			' that maps ids to meaning depends on these numbers, so renumbering a group changes
			' its token identity.
			dynamicLexicalPatternGroup.TokenId = 1
			' Example: two spaces, a line break and a tab in a row give a single token with id 1,
			' not four.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("{LineTerminatorWhitespace}+"))
			' Whitespace is the first group added, so a run of blanks is taken before any other
			' default-state group is tried.
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			' The dot is classified as an operator, while the six bracket groups that follow use
			' the Delimiter classification, so member access and grouping can be coloured
			' differently.
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "Dot", classificationTypeProvider.Operator)
			' Dot has id 2. In "obj.name" the dot between the two words is this token.
			dynamicLexicalPatternGroup.TokenId = 2
			' Explicit patterns are literal text, so ".", "(" and "?" need no escaping here. Regex
			' groups further down escape the same characters, for example "\?" and "\.".
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("."))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			' Parentheses, braces and square brackets each get their own group, in open-then-close
			' pairs with consecutive ids.
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OpenParenthesis", classificationTypeProvider.Delimiter)
			' Open and close share a classification but not an id, here 3 and 4. A consumer that
			' matches brackets can tell them apart by id even though they are coloured alike.
			dynamicLexicalPatternGroup.TokenId = 3
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("("))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "CloseParenthesis", classificationTypeProvider.Delimiter)
			dynamicLexicalPatternGroup.TokenId = 4
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern(")"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			' In these Explicit groups "{" and "}" are literal characters. In the Regex groups
			' further down, braces instead wrap macro names such as {Digit} and {Alpha}.
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OpenCurlyBrace", classificationTypeProvider.Delimiter)
			dynamicLexicalPatternGroup.TokenId = 5
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("{"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "CloseCurlyBrace", classificationTypeProvider.Delimiter)
			dynamicLexicalPatternGroup.TokenId = 6
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("}"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			' Likewise "[" and "]" are literal here. Inside Regex patterns, such as the string
			' text groups, they open and close a character class.
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OpenSquareBrace", classificationTypeProvider.Delimiter)
			dynamicLexicalPatternGroup.TokenId = 7
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("["))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "CloseSquareBrace", classificationTypeProvider.Delimiter)
			dynamicLexicalPatternGroup.TokenId = 8
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("]"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			' From here to KeywordYield, each group matches fixed text with the Keyword or BuiltIn
			' classification and takes ids 9 to 82 in list order. Every one of them uses the same
			' case rule and look-ahead.
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordInfinity", classificationTypeProvider.Keyword)
			' Keyword ids begin at 9, right after the eight punctuation groups.
			dynamicLexicalPatternGroup.TokenId = 9
			' Matching is exact-case, so "If", "NULL" or "True" are not keywords and are coloured
			' as identifiers.
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			' A keyword matches only when a non-word character or the end of the document follows
			' it. Example: "do" in "double" fails because "u" follows, so the whole word falls
			' through to Identifier. "\z" lets a keyword typed as the very last text in the editor
			' still be recognised.
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' Example: "Infinity" followed by ")" or a space is a keyword token, id 9. "Infinity2"
			' fails the look-ahead on "2" and is left for the Identifier group, which takes the
			' whole word.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("Infinity"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordAlert", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 10
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' Only the exact lower-case spelling counts, so "Alert" is coloured as an identifier.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("alert"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordNaN", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 11
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' Under the sensitive rule only the mixed-case "NaN" matches; "nan" and "NAN" are
			' identifiers. "isNaN" never reaches this group, because at its first letter the first
			' group that matches is KeywordIsNaN further down.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("NaN"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordArguments", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 12
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' A longer word that begins with this one, such as "argumentsList", fails the
			' look-ahead and becomes a single identifier token. The lexer does not split it.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("arguments"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			' Array, Math, Number, Object, String and Date use the BuiltIn classification, not
			' Keyword, so they can be given their own colour.
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "Array", classificationTypeProvider.BuiltIn)
			' Array's id, 13, falls between the keyword ids because groups are numbered in the
			' order they are added, whatever their classification.
			dynamicLexicalPatternGroup.TokenId = 13
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("Array"))
			' The second pattern makes the literal pair "[]" part of the Array group, with the
			' same look-ahead rule.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("[]"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordBreak", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 14
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' In "break;" the semicolon is a non-word character, so the look-ahead passes and the
			' token ends before it.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("break"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordCase", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 15
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' In "case 1:" the space ends the keyword. "cases" fails on "s" and becomes an
			' identifier.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("case"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordCatch", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 16
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' "catch" and "case" share "ca", but neither is a prefix of the other, so their order
			' has no effect.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("catch"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordClass", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 17
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' "class", "const" and "continue" all begin with "c", and none is a prefix of another,
			' so each word has exactly one keyword group able to match it.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("class"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordConst", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 18
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' In "constructor" the "const" match is followed by "r", so it is rejected and the
			' whole word becomes one identifier token.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("const"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordContinue", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 19
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("continue"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordDefault", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 20
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' In "default:" inside a switch, the colon satisfies the look-ahead.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("default"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordDelete", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 21
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' The same word appears again in OperatorDelete, with id 85 and the Operator
			' classification. This earlier Keyword group, id 21, is tried first.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("delete"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordDo", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 22
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("do"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordElse", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 23
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' In "else{" the brace passes the look-ahead, so no space is needed after a keyword.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("else"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordEval", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 24
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("eval"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordExtends", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 25
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' In "extends Base" the space ends the keyword, and "Base" then goes to the Identifier
			' group.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("extends"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordFalse", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 26
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("false"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordFinally", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 27
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' "finally" and "false" both start with "f" but differ at the second letter, so their
			' order has no effect.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("finally"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordFor", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 28
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' "for" is tried before "function", but "function" does not start with "for", so the
			' order does not matter here.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("for"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordFunction", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 29
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' In "function(" the parenthesis passes the look-ahead, so anonymous functions are
			' coloured as well.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("function"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordGoto", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 30
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("goto"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordHasOwnProperty", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 31
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("hasOwnProperty"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordIf", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 32
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' In "if(" the parenthesis ends the match. In "iff" the look-ahead sees "f" and
			' rejects it.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("if"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordImplements", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 33
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' "implements" is listed before "import". They share "im", but neither is a prefix of
			' the other.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("implements"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordImport", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 34
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("import"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordIn", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 35
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' "in" is listed before "instanceof", and the look-ahead is what keeps them apart. In
			' "instanceof" the "in" match is followed by "s", a word character, so it is rejected
			' and the next group takes the full word.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("in"))
			' The same look-ahead also separates "in" from "int" and "interface" below: in "int"
			' the "in" match is followed by "t".
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordInstanceof", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 36
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' This group takes the full word once the shorter "in" has been rejected.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("instanceof"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordInt", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 37
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' In "interface" the "int" match is followed by "e", so it fails and the next group
			' takes the whole word. In "int[]" the bracket ends the match.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("int"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordInterface", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 38
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("interface"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordIsFinite", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 39
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' isFinite, isNaN and isPrototypeOf are matched as whole camel-case words. "isfinite"
			' differs in case and is an identifier.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("isFinite"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordIsNaN", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 40
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("isNaN"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordIsPrototypeOf", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 41
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("isPrototypeOf"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordLet", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 42
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' In "letter" the "let" match is followed by "t", so the whole word stays an
			' identifier.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("let"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordLong", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 43
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("long"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordName", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 44
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' "name" is classified as a keyword wherever it stands alone. Both "var name" and
			' "obj.name" colour it like "if".
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("name"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "Math", classificationTypeProvider.BuiltIn)
			dynamicLexicalPatternGroup.TokenId = 45
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' Math is BuiltIn with id 45. "Math.max" gives Math, a Dot token and then "max" as an
			' identifier.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("Math"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordNative", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 46
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("native"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordNew", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 47
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' In "newValue" the look-ahead rejects the "new" match on "V", so the word is one
			' identifier. "new Date()" gives this keyword, a whitespace token, the built-in Date
			' and then the two parentheses.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("new"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordNull", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 48
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' Only lower-case "null" is a keyword. "nullable" fails the look-ahead on "a".
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("null"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordPackage", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 49
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("package"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordParseFloat", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 50
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' parseFloat and parseInt share the prefix "parse" but differ after it, so neither can
			' take the other's text.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("parseFloat"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordParseInt", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 51
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("parseInt"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "Number", classificationTypeProvider.BuiltIn)
			dynamicLexicalPatternGroup.TokenId = 52
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' Number is BuiltIn with exact case, so the lower-case "number" is an identifier.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("Number"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "Object", classificationTypeProvider.BuiltIn)
			dynamicLexicalPatternGroup.TokenId = 53
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' Object is BuiltIn with id 53. "object" and "Objects" are identifiers, the second
			' because "s" fails the look-ahead.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("Object"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordPrivate", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 54
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("private"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordProtected", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 55
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("protected"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordPrototype", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 56
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' "prototype" and "protected" share "prot" and differ at the fifth letter, so neither
			' can match the other.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("prototype"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordPublic", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 57
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("public"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordReturn", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 58
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' In "return;" the semicolon passes the look-ahead, while "returned" fails on "e".
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("return"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordShort", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 59
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("short"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordStatic", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 60
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("static"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordSuper", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 61
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' In "super(" the parenthesis passes the look-ahead, so a call to the parent
			' constructor is coloured as a keyword.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("super"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "String", classificationTypeProvider.BuiltIn)
			dynamicLexicalPatternGroup.TokenId = 62
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' String is BuiltIn, and the lower-case "string" is an identifier. Text between quotes
			' never reaches this group, because the string states take it.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("String"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "Date", classificationTypeProvider.BuiltIn)
			dynamicLexicalPatternGroup.TokenId = 63
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' Date is BuiltIn with id 63. "Dates" fails the look-ahead and becomes an identifier.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("Date"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordSwitch", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 64
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("switch"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordSynchronized", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 65
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("synchronized"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordThis", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 66
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' In "this.x" the dot passes the look-ahead, while "thisArg" fails on "A".
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("this"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordThrow", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 67
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("throw"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordThrows", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 68
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' "throws" comes after "throw". In "throws" the shorter word fails its look-ahead on
			' "s", so the longer one still matches.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("throws"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordToString", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 69
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' Member names such as toString, valueOf and hasOwnProperty are also coloured as
			' keywords. In "obj.toString()" the dot is its own token, and "(" satisfies the
			' look-ahead.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("toString"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordTransient", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 70
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("transient"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordTrue", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 71
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' "true" and "try" share "tr", but neither is a prefix of the other.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("true"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordTry", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 72
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("try"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordTypeof", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 73
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' This Keyword group, id 73, takes "typeof" before OperatorTypeOf, id 86, is tried.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("typeof"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordUndefined", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 74
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' "undefined" is matched only in lower case and only as a whole word.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("undefined"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordValueOf", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 75
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("valueOf"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordVar", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 76
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' In "variable" the "var" match is followed by "i", so it is rejected. A capitalised
			' "Var" is an identifier.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("var"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordVariables", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 77
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' Exact-case matching means only "Variables" with a capital V is coloured. "variables"
			' is an identifier.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("Variables"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordVoid", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 78
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' This Keyword group, id 78, is tried before OperatorVoid, id 88, which has the same
			' text.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("void"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordVolatile", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 79
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' "void" and "volatile" share "vo", but neither is a prefix of the other.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("volatile"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordWhile", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 80
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("while"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordWith", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 81
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' "while" and "with" differ at the second letter, so their order has no effect.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("with"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "KeywordYield", classificationTypeProvider.Keyword)
			dynamicLexicalPatternGroup.TokenId = 82
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Sensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("yield"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			' Identifier has id 83 and is the only default-state group whose pattern can match an
			' arbitrary word.
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Regex, "Identifier", classificationTypeProvider.Identifier)
			dynamicLexicalPatternGroup.TokenId = 83
			' Identifier comes after every keyword and built-in group. A word is coloured as an
			' identifier only if none of those, each bounded by its look-ahead, matched first.
			' Identifiers start with an underscore or a letter, so "2abc" is never an identifier.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("(_ | {Alpha})({Word})*"))
			' Example: "_count2" is one identifier token. A leading dollar sign is not one of the
			' allowed first characters, so a name such as "$el" does not start a match here.
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			' From here on the groups are operators with ids 84 to 129, apart from the two Prompt
			' groups at 90 and 114.
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorInstanceOf", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 84
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.AutoCorrect
			' Unlike the keyword groups, the word-operator groups set no look-ahead, so their
			' match does not depend on the character that follows.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("instanceof"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorDelete", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 85
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.AutoCorrect
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("delete"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorTypeOf", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 86
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.AutoCorrect
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("typeof"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorUnsignedRightShiftAssignment", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 87
			' Throughout the operator list, every multi-character operator is listed ahead of any
			' shorter operator that is a prefix of it. Examples: ">>>=" before ">>>", ">>" and
			' ">", and "!==" before "!=" and "!". Keep that order when adding an operator, or the
			' shorter one would split the longer.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern(">>>="))
			' Example: in "x >>>= 2" this group takes all four characters as one token, id 87.
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorVoid", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 88
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.AutoCorrect
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("void"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorStrictNotEqual", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 89
			' In "a !== b" this group takes three characters, id 89, before "!=" at id 96 or "!"
			' at id 116 is tried.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("!=="))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Regex, "PromptTest", classificationTypeProvider.Prompt)
			' PromptTest shares the Prompt classification with the group at id 114. The difference
			' is that this one leaves the question marks outside the token.
			dynamicLexicalPatternGroup.TokenId = 90
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Insensitive
			' Both question marks here are look-around checks and are not part of the token. Only
			' the run of letters between them is matched, so "?ab?" gives "ab", while "?a1?" fails
			' because a digit breaks the letter run.
			dynamicLexicalPatternGroup.LookBehindPattern = "\?"
			dynamicLexicalPatternGroup.LookAheadPattern = "\?"
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("{Alpha}+"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorLeftShiftAssignment", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 91
			' "<<=" comes ahead of "<<", "<=" and "<", ids 107, 108 and 126, all of which are
			' prefixes of it.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("<<="))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorStrictEqual", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 92
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("==="))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorRightShiftAssignment", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 93
			' ">>=" comes ahead of ">=" at id 111 and ">>" at id 112, both prefixes of it.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern(">>="))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorZeroFillRightShift", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 94
			' ">>=" is listed before ">>>", which is safe because neither is a prefix of the
			' other. Both still come before ">>".
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern(">>>"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorDecrement", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 95
			' "--" and "-=" appear before the single "-" further down, so "x--" and "x -= 1" each
			' give one operator token.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("--"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorNotEqual", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 96
			' "!=" sits after "!==" and before the lone "!", so "a != b" gives one token with id
			' 96.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("!="))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorRemainderAssignment", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 97
			' In "x %= 3" the two characters form one token, id 97, because the single "%" group,
			' id 117, comes later.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("%="))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorLogicalAND", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 98
			' Neither "&&" nor "&=" is a prefix of the other, so their relative order is free, but
			' both must stay ahead of "&" at id 118.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("&&"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorBitwiseAndAssignement", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 99
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("&="))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorMultiplicationAssignment", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 100
			' "*=" must stay ahead of the single "*" at id 119.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("*="))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorDivisionAssignment", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 101
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("/="))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorBitwiseXorAssignment", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 102
			' "^=" must stay ahead of "^" at id 123.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("^="))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorLogicalOR", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 103
			' "||" and "|=" come before the single "|" near the end of the list.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("||"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorBitwiseOrAssignment", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 104
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("|="))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorIncrement", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 105
			' In "i++" this group takes both plus signs as one token, id 105. "i+++j" gives "++"
			' and then "+", because the longer group is tried first.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("++"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorAdditionAssignment", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 106
			' "+=" must stay ahead of the single "+" at id 127.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("+="))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorLeftShift", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 107
			' In "1 << 4" this is one token. "<<=" at id 91 was tried first and failed on the
			' space.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("<<"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorLessEqual", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 108
			' "<=" does not begin "<<", so its place relative to "<<" is free, but it must stay
			' ahead of "<".
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("<="))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorMinusAssignment", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 109
			' In "x -= 1" this group gives one token, id 109.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("-="))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorEqual", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 110
			' "==" sits after "===" so "a === b" gives one strict-equality token rather than "=="
			' followed by "=".
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("=="))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorGreaterEqual", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 111
			' ">=" must stay ahead of ">" at id 129.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern(">="))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorRightShift", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 112
			' ">>" is placed after the three longer shift operators that begin with it: ">>>=",
			' ">>=" and ">>>".
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern(">>"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorIn", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 113
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.AutoCorrect
			' This word operator has id 113. The keyword group with the same text, id 35, comes
			' much earlier in the list.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("in"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Regex, "Prompt", classificationTypeProvider.Prompt)
			dynamicLexicalPatternGroup.TokenId = 114
			' The whole placeholder, both question marks included, becomes one Prompt token. The
			' name must start with a letter, then letters, digits or underscores may follow.
			' "?name1?" matches, while "?1name?" and "??" do not. This group sits ahead of the
			' single "?" operator group so that a placeholder is not split into "?", identifier,
			' "?".
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("\?({Alpha})({Word})*\?"))
			' Prompt has id 114 and the same classification as PromptTest at id 90.
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorMinus", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 115
			' This group is only reached after "--" (id 95) and "-=" (id 109) have failed, so "a -
			' b" gives a single-character token.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("-"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorLogicalNOT", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 116
			' The lone "!" comes after "!==" and "!=", so "!x" gives id 116 and then an
			' identifier.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("!"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorRemainder", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 117
			' The lone "%" comes after "%=".
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("%"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorBitwiseAND", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 118
			' The lone "&" comes after "&&" and "&=".
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("&"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorMultiplication", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 119
			' The lone "*" comes after "*=", so "a * b" gives id 119.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("*"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorComma", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 120
			' The comma takes the Operator classification, not Delimiter, so it is coloured like
			' operators rather than like the brackets.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern(","))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorDivision", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 121
			' The lone "/" comes after "/=". Comment openers are not matched here, because they
			' start child states.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("/"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorTernary", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 122
			' The lone "?" is the last resort for a question mark. It only applies where the
			' Prompt pattern above failed, for example in "a ? b : c".
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("?"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorBitwiseXOR", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 123
			' The lone "^" comes after "^=".
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("^"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorBitwiseOR", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 124
			' The lone "|" comes after "||" and "|=", ids 103 and 104.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("|"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorBitwiseNOT", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 125
			' No longer operator begins with "~", so its position in the list does not matter.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("~"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorLessThan", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 126
			' The lone "<" comes after "<<=", "<<" and "<=".
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("<"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorAddition", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 127
			' The lone "+" comes after "++" and "+=".
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("+"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorAssignment", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 128
			' The single equals sign is tried after "===" and "==", the only operators that begin
			' with "=". "a = b" therefore gives id 128.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("="))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "OperatorGreaterThan", classificationTypeProvider.Operator)
			dynamicLexicalPatternGroup.TokenId = 129
			' The lone ">" comes after every operator that begins with ">".
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern(">"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			' Number groups come after all the operators. A leading minus is never part of a
			' number: "-2.5" gives OperatorMinus, id 115, and then "2.5" as RealNumber.
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Regex, "RealNumber", classificationTypeProvider.Number)
			dynamicLexicalPatternGroup.TokenId = 130
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' Real numbers are tried before integers. Otherwise "3.14" would lex as the integer 3
			' (a dot counts as a non-word character, so the look-ahead passes), then a Dot, then
			' 14. Examples of matches: "3.14", "1.5e-3", "2E10". "1." is not matched, because at
			' least one digit must follow the dot.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("{Digit}* \. {Digit}+ ([Ee] [\+\-]? {Digit}+)?"))
			' This covers exponent forms with no dot, such as "6e+2" or "2E10".
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("{Digit}+ [Ee] [\+\-]? {Digit}+"))
			' The exponent sign is optional in both patterns, so "1e5", "1e+5" and "1e-5" each
			' become one token with id 130.
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Regex, "IntegerNumber", classificationTypeProvider.Number)
			dynamicLexicalPatternGroup.TokenId = 131
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' The integer look-ahead also keeps hex literals intact. In "0x1F" the integer pattern
			' can take "0", but the next character "x" is a word character, so the match is
			' rejected and HexNumber below gets the whole literal.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("{Digit}+"))
			' IntegerNumber, id 131, accepts any run of digits, so "007" is one token. A digit run
			' followed by a letter, as in "12px", fails the look-ahead.
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Regex, "HexNumber", classificationTypeProvider.Number)
			dynamicLexicalPatternGroup.TokenId = 132
			dynamicLexicalPatternGroup.CaseSensitivity = CaseSensitivity.Insensitive
			dynamicLexicalPatternGroup.LookAheadPattern = "{NonWord}|\z"
			' Case-insensitive, so "0X1f" and "0xFF" both match. The look-ahead rejects a run such
			' as "0x1G", where a word character follows the hex digits.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("0x {HexDigit}+"))
			' At least one hex digit is required, so "0x" on its own does not match.
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			' From here on, each non-default state gets its classification, a default token, one
			' scope with start and end delimiters, and the groups that match inside it.
			dynamicLexicalState = LexicalStates.Item("PrimaryString")
			' Everything inside the double-quoted string, including the quote delimiters, gets the
			' String classification through this default. The delimiter groups pass no
			' classification of their own.
			dynamicLexicalState.DefaultClassificationType = classificationTypeProvider.String
			' This default id equals the TokenId of the PrimaryStringText group below (133). Any
			' character that no group in this state matches, such as a backslash not followed by a
			' quote, gets the same token id and key as ordinary string text, so both look the
			' same. Keep the two numbers equal if either changes.
			DirectCast(dynamicLexicalState, LexicalStateBase).DefaultTokenId = 133
			DirectCast(dynamicLexicalState, LexicalStateBase).DefaultTokenKey = "PrimaryStringText"
			' The scope defines how the state is entered and left. Its start group is tried while
			' lexing the default state, and its end group closes the state.
			dynamicLexicalScope = New DynamicLexicalScope()
			' Each child state gets exactly one scope, so there is a single way in and a single
			' way out.
			dynamicLexicalState.LexicalScopes.Add(dynamicLexicalScope)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "PrimaryStringStartDelimiter", Nothing)
			' The start delimiter id 134 differs from the text id 133 and the end id 135, so the
			' opening quote, the contents and the closing quote can be told apart by id.
			dynamicLexicalPatternGroup.TokenId = 134
			' A single double quote; in Visual Basic source it is written as two quote characters
			' inside the literal.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern(""""))
			' The start group is assigned to the scope rather than added to the state's
			' LexicalPatternGroups, because it has to match from the default state, before the
			' string state is active.
			dynamicLexicalScope.StartLexicalPatternGroup = dynamicLexicalPatternGroup
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Regex, "PrimaryStringEndDelimiter", Nothing)
			dynamicLexicalPatternGroup.TokenId = 135
			' A string ends at its closing double quote or at the first line break, whichever
			' comes first. An unterminated string such as "abc followed by a new line therefore
			' stops colouring at the end of that line instead of running on into the code below.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("[\""\n]"))
			' In the Visual Basic literal above, the doubled quote stands for one quote character,
			' so the regex is a class of a quote or a newline. When a newline ends the string, it
			' is consumed as this end token, id 135.
			dynamicLexicalScope.EndLexicalPatternGroup = dynamicLexicalPatternGroup
			' The escaped delimiter is added to the state's own pattern groups, not to the scope.
			' It only applies while already inside the string.
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "PrimaryStringEscapedDelimiter", Nothing)
			dynamicLexicalPatternGroup.TokenId = 136
			' This is a literal backslash followed by a double quote. At a backslash the end
			' pattern cannot match, so the pair is consumed whole here, and the quote inside it
			' never closes the string.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("\"""))
			' The escaped pair has id 136, separate from the text id 133, although both are
			' coloured by the state's String classification.
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			' This group is a Regex group, unlike the Explicit start and escape groups, because it
			' needs a negated character class.
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Regex, "PrimaryStringText", Nothing)
			dynamicLexicalPatternGroup.TokenId = 133
			' Backslash is left out of this class on purpose. A backslash must reach the
			' escaped-delimiter group, which needs to see it together with the quote that follows.
			' Example: in "a\"b" the text group takes a, the escaped group takes the backslash and
			' quote, and the text group takes b. Only the final quote closes the string.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("[^\""\\\n]+"))
			' The escaped and text groups can never both start at the same character: text never
			' starts at a backslash, and the escape always does. Their order within the state is
			' therefore free.
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalState = LexicalStates.Item("AlternateString")
			' Both string states use the String classification, so the two quote styles look the
			' same.
			dynamicLexicalState.DefaultClassificationType = classificationTypeProvider.String
			' The default id equals the AlternateStringText group's id (137), so unmatched
			' characters read as ordinary string text.
			DirectCast(dynamicLexicalState, LexicalStateBase).DefaultTokenId = 137
			DirectCast(dynamicLexicalState, LexicalStateBase).DefaultTokenKey = "AlternateStringText"
			dynamicLexicalScope = New DynamicLexicalScope()
			' AlternateString gets its own new scope, built the same way as PrimaryString's.
			dynamicLexicalState.LexicalScopes.Add(dynamicLexicalScope)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "AlternateStringStartDelimiter", Nothing)
			dynamicLexicalPatternGroup.TokenId = 138
			' One apostrophe opens the string. An apostrophe inside a double-quoted string never
			' reaches this group, because the string states have no child states.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("'"))
			dynamicLexicalScope.StartLexicalPatternGroup = dynamicLexicalPatternGroup
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Regex, "AlternateStringEndDelimiter", Nothing)
			dynamicLexicalPatternGroup.TokenId = 139
			' The single-quoted string follows the same rules as the double-quoted one. It ends at
			' the closing apostrophe or at a line break, whichever comes first.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("['\n]"))
			' Example: in 'it\'s' the text group takes "it", the escape group takes the backslash
			' and apostrophe, the text group takes "s", and the last apostrophe ends the string.
			dynamicLexicalScope.EndLexicalPatternGroup = dynamicLexicalPatternGroup
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "AlternateStringEscapedDelimiter", Nothing)
			dynamicLexicalPatternGroup.TokenId = 140
			' This is a backslash followed by an apostrophe. It is consumed as one escaped token
			' so the apostrophe does not end the string.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("\'"))
			' In an Explicit pattern the backslash is a plain character, so this matches the
			' two-character pair, id 140.
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Regex, "AlternateStringText", Nothing)
			dynamicLexicalPatternGroup.TokenId = 137
			' Backslash and newline are left out for the same reasons as in the double-quoted
			' string. A backslash not followed by an apostrophe takes the state's default token
			' 137.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("[^'\\\n]+"))
			' A double quote is ordinary text here, because only an apostrophe or a newline can
			' end this state. In 'say "hi"' the double quotes are part of the text token.
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalState = LexicalStates.Item("SingleLineComment")
			' Line comments take the Comment classification from the provider. Block comments
			' below use the same one.
			dynamicLexicalState.DefaultClassificationType = classificationTypeProvider.Comment
			' The default id equals the SingleLineCommentText group's id (141).
			DirectCast(dynamicLexicalState, LexicalStateBase).DefaultTokenId = 141
			DirectCast(dynamicLexicalState, LexicalStateBase).DefaultTokenKey = "SingleLineCommentText"
			dynamicLexicalScope = New DynamicLexicalScope()
			dynamicLexicalState.LexicalScopes.Add(dynamicLexicalScope)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "SingleLineCommentStartDelimiter", Nothing)
			dynamicLexicalPatternGroup.TokenId = 142
			' Example: in "x = 1; // note" everything from the two slashes onward belongs to this
			' state.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("//"))
			dynamicLexicalScope.StartLexicalPatternGroup = dynamicLexicalPatternGroup
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Regex, "SingleLineCommentEndDelimiter", Nothing)
			dynamicLexicalPatternGroup.TokenId = 143
			' A line comment runs to the line break. At the end of the document with no line
			' break, it simply runs to the end.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("\n"))
			' The line break is consumed as the end token, id 143, and lexing continues in the
			' default state at the start of the next line.
			dynamicLexicalScope.EndLexicalPatternGroup = dynamicLexicalPatternGroup
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Regex, "SingleLineCommentText", Nothing)
			dynamicLexicalPatternGroup.TokenId = 141
			' The text class stops only at a newline, so the whole rest of the line is one token.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("[^\n]+"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalState = LexicalStates.Item("MultiLineComment")
			' Block comments share the Comment classification with line comments.
			dynamicLexicalState.DefaultClassificationType = classificationTypeProvider.Comment
			' As in the string states, the default token id equals the text group's id (144).
			' Unmatched characters, such as a single "*", read as comment text.
			DirectCast(dynamicLexicalState, LexicalStateBase).DefaultTokenId = 144
			DirectCast(dynamicLexicalState, LexicalStateBase).DefaultTokenKey = "MultiLineCommentText"
			dynamicLexicalScope = New DynamicLexicalScope()
			dynamicLexicalState.LexicalScopes.Add(dynamicLexicalScope)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "MultiLineCommentStartDelimiter", Nothing)
			dynamicLexicalPatternGroup.TokenId = 145
			' The start pair, id 145, is matched from the default state like the other scope
			' starts.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("/*"))
			dynamicLexicalScope.StartLexicalPatternGroup = dynamicLexicalPatternGroup
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "MultiLineCommentEndDelimiter", Nothing)
			dynamicLexicalPatternGroup.TokenId = 146
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("*/"))
			dynamicLexicalScope.EndLexicalPatternGroup = dynamicLexicalPatternGroup
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Regex, "MultiLineCommentLineTerminator", Nothing)
			dynamicLexicalPatternGroup.TokenId = 147
			' Line breaks inside a block comment get their own token id (147). Text tokens
			' therefore never span lines, because the text class below also excludes the newline.
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("\n"))
			' Adding the line-break group to the state is what lets a block comment span lines.
			' Unlike in the string states, a newline here does not end the scope.
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
			dynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Regex, "MultiLineCommentText", Nothing)
			dynamicLexicalPatternGroup.TokenId = 144
			dynamicLexicalPatternGroup.Patterns.Add(New DynamicLexicalPattern("[^\*\n]+"))
			dynamicLexicalState.LexicalPatternGroups.Add(dynamicLexicalPatternGroup)
		End Sub
	End Class  ' JavaScriptLexer
End Namespace
