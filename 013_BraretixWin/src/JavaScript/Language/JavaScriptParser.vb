' Turns a JavaScript text snapshot into a JavaScriptParseData of annotated tokens for editor quick
' info. Parse runs two passes: the first wraps every non-whitespace token and links each to its
' neighbours through PreviousToken and NextToken. The second walks that chain, setting assigns,
' AssignedType and QuickInfo, and records functions in ScriptFunctions and variables in
' ScriptVariables. Two stacks of brace and parenthesis Ids, plus flags set by the keywords
' function, var and let, carry context from one token to the next identifier. FindTokenForward and
' FindTokenBackward search the linked chain by token key.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports ActiproSoftware.Text
Imports ActiproSoftware.Text.Parsing
Imports ActiproSoftware.Text.Utility
Imports Braretix.Win.JavaScript.Editor

Namespace JavaScript.Language
	''' <summary>
	''' Implements the editor's IParser. Parse holds all its state in locals, so no state is kept
	''' between calls.
	''' </summary>
	Public Class JavaScriptParser
		Implements ActiproSoftware.Text.Parsing.IParser

		''' <summary>
		''' Fixed string returned as this parser's IParser key.
		''' </summary>
		Public ReadOnly Property Key() As String Implements ActiproSoftware.Text.Parsing.IParser.Key
			Get
				Return "JavaScriptParser"
			End Get
		End Property

		''' <summary>
		''' Returns a new JavaScriptParseData each call, filled from request.Snapshot. The second
		''' pass needs the chain from the first pass fully linked, because identifier handling looks
		''' ahead at NextToken.
		''' </summary>
		Public Function Parse(ByVal request As IParseRequest) As IParseData _
		 Implements ActiproSoftware.Text.Parsing.IParser.Parse

			Dim data As New JavaScriptParseData
			Dim currentToken As Braretix.Win.JavaScript.Language.JavaScriptToken = Nothing
			Dim previousToken As Braretix.Win.JavaScript.Language.JavaScriptToken = Nothing

			' Set by the function keyword and cleared by the next "(" or identifier, so only the
			' name right after "function" counts as a declaration.
			Dim bHasFunctionDeclaration As Boolean = False
			' Set when an identifier follows the function keyword and cleared at ")", so names
			' inside the following parentheses become parameters.
			Dim bGotParameter As Boolean = False
			' Set by var or let and cleared after the next identifier, so only that one identifier
			' is forced to be a variable.
			Dim gotDeclaration As Boolean = False

			' Holds the Ids of the open curly braces, innermost on top. It is seeded with 0 so
			' top-level identifiers get BlockScopeId 0.
			Dim functionScope As New Stack(Of Integer)
			functionScope.Push(0)
			' Holds the Ids of the open parentheses, seeded with 0, and supplies PGroupId to
			' identifiers inside them.
			Dim funcgroups As New Stack(Of Integer)
			funcgroups.Push(0)

			'go from start to end of text.
			Dim reader As ITextSnapshotReader = request.Snapshot.GetReader(0)
			' First pass. PeekToken looks at the token without advancing, and ReadToken always
			' advances, so each token is visited once. Whitespace is consumed without being
			' stored.
			While reader.IsAtSnapshotEnd = False
				Select Case reader.PeekToken().Key
					Case "Whitespace" : reader.ReadToken()
					Case Else
						' The wrapper is built before ReadToken moves the reader past the token.
						' Add returns the stored token, which is then linked to the previous one.
						currentToken = data.Add(New JavaScriptToken(reader))
						currentToken.PreviousToken = previousToken
						If previousToken IsNot Nothing Then previousToken.NextToken = currentToken
						previousToken = currentToken

						reader.ReadToken()
				End Select
			End While

			' Empty or whitespace-only text returns at once, so First is never called on an empty
			' list.
			If data.Count = 0 Then Return data

			' Second pass. Every branch ends either by falling through to the advance at the end
			' of the loop or by advancing itself before Continue While.
			currentToken = data.First()
			While currentToken IsNot Nothing

				Select Case currentToken.Key
					Case "Whitespace" : Exit Select
					Case "Dot" : currentToken.assigns = True
					Case "OpenParenthesis"
						currentToken.assigns = True
						bHasFunctionDeclaration = False
						' Pushing the "(" Id lets identifiers up to the matching ")" report it as
						' PGroupId. Clearing bHasFunctionDeclaration keeps names inside the
						' parentheses from being taken as function declarations.
						funcgroups.Push(currentToken.Id)
					Case "CloseParenthesis"
						' Stack.Pop throws on an empty stack. Extra closing parentheses can pop
						' the seed 0, and any further ones are ignored here.
						If funcgroups.Count > 0 Then funcgroups.Pop()
						' Ends the parameter list, so identifiers after ")" are no longer treated
						' as parameters.
						bGotParameter = False
					' The brace Id becomes the BlockScopeId of identifiers up to the matching "}".
					Case "OpenCurlyBrace" : functionScope.Push(currentToken.Id)
					Case "CloseCurlyBrace"
						' Guarded like the parenthesis pop, so unbalanced "}" tokens do not throw.
						If functionScope.Count > 0 Then functionScope.Pop()
					Case "OpenSquareBrace"
					' Only the closing square brace carries the Array type; "[" is left untouched.
					Case "CloseSquareBrace" : currentToken.assigns = True : currentToken.AssignedType = JavaScriptToken.TokenTypeAssignation.Array
					Case "KeywordInfinity"
						currentToken.assigns = True
						currentToken.AssignedType = JavaScriptToken.TokenTypeAssignation.Number
						' Quick info for these keywords comes from
						' JavaScriptEditor.KeywordQuickInfo, indexed by the token key.
						currentToken.QuickInfo = JavaScriptEditor.KeywordQuickInfo(currentToken.Key)
					Case "KeywordNaN"
						currentToken.assigns = True
						currentToken.AssignedType = JavaScriptToken.TokenTypeAssignation.Number
						currentToken.QuickInfo = JavaScriptEditor.KeywordQuickInfo(currentToken.Key)
					Case "KeywordArguments"
						currentToken.assigns = True
						currentToken.AssignedType = JavaScriptToken.TokenTypeAssignation.Array
						currentToken.QuickInfo = JavaScriptEditor.KeywordQuickInfo(currentToken.Key)
					Case "KeywordBreak", "KeywordCase", "KeywordCatch", "KeywordConst", "KeywordContinue", "KeywordDefault", "KeywordDelete", "KeywordDo", "KeywordElse", "KeywordEval"
						currentToken.QuickInfo = JavaScriptEditor.KeywordQuickInfo(currentToken.Key)
					Case "KeywordClass", "KeywordExtends"

					Case "KeywordFalse"
						currentToken.assigns = True
						currentToken.AssignedType = JavaScriptToken.TokenTypeAssignation.Boolean
					Case "KeywordFinally", "KeywordFor"
						currentToken.AssignedType = JavaScriptToken.TokenTypeAssignation.Boolean
					Case "KeywordFunction"
						' Arms the next identifier as a function declaration. Its QuickInfo still
						' comes from the keyword table.
						bHasFunctionDeclaration = True
						currentToken.QuickInfo = JavaScriptEditor.KeywordQuickInfo(currentToken.Key)

					Case "KeywordGoto"

					Case "KeywordHasOwnProperty"
					Case "KeywordIf"
						currentToken.QuickInfo = JavaScriptEditor.KeywordQuickInfo(currentToken.Key)
					Case "KeywordImplements", "KeywordImport", "KeywordIn", "KeywordInstanceof", "KeywordInt", "KeywordInterface"
					Case "KeywordIsFinite"
						currentToken.assigns = True
						currentToken.AssignedType = JavaScriptToken.TokenTypeAssignation.Boolean
					Case "KeywordIsNaN"
						currentToken.assigns = True
						currentToken.AssignedType = JavaScriptToken.TokenTypeAssignation.Boolean
					Case "KeywordIsPrototypeOf"
						currentToken.assigns = True
						currentToken.AssignedType = JavaScriptToken.TokenTypeAssignation.Boolean
					Case "KeywordLength"
						currentToken.assigns = True
						currentToken.AssignedType = JavaScriptToken.TokenTypeAssignation.Number
					Case "KeywordLet"
						currentToken.QuickInfo = JavaScriptEditor.KeywordQuickInfo(currentToken.Key)
						' With let and var, the next identifier is registered as a variable
						' whether or not an operator follows it.
						gotDeclaration = True
					Case "KeywordLong"
					Case "KeywordMath"
						' Math takes its quick info from the built-in object entry. Continue While
						' skips the shared advance at the end of the loop, so the token must be
						' advanced here, or the loop would never end.
						currentToken.QuickInfo = JavaScriptEditor.BuiltInObjects("KeywordMath").HtmlContentProvider
						currentToken = currentToken.NextToken
						Continue While
					Case "KeywordName"
					Case "KeywordNative"
					Case "KeywordNew"
					Case "KeywordNull"
						currentToken.assigns = True
					Case "KeywordPackage"
					Case "KeywordPrivate"
					Case "KeywordProtected"
					Case "KeywordPrototype"
					Case "KeywordPublic"
					Case "KeywordReturn"
						currentToken.QuickInfo = JavaScriptEditor.KeywordQuickInfo(currentToken.Key)
					Case "KeywordShort"
					Case "KeywordStatic"
					Case "KeywordSuper"
					Case "KeywordSwitch"
					Case "KeywordSynchronized"
					Case "KeywordThis"
					Case "KeywordThrow"
					Case "KeywordThrows"
					Case "KeywordToString"
						currentToken.assigns = True
						currentToken.AssignedType = JavaScriptToken.TokenTypeAssignation.String
					Case "KeywordTransient"
					Case "KeywordTrue"
						currentToken.assigns = True
						currentToken.AssignedType = JavaScriptToken.TokenTypeAssignation.Boolean
					Case "KeywordTry"
					Case "KeywordTypeof"
					Case "KeywordUndefined"
						currentToken.assigns = True
						currentToken.AssignedType = JavaScriptToken.TokenTypeAssignation.undefined
					Case "KeywordValueOf"
					Case "KeywordVar"
						gotDeclaration = True
						currentToken.QuickInfo = JavaScriptEditor.KeywordQuickInfo(currentToken.Key)
					Case "KeywordVoid"
					Case "KeywordVolatile"
					Case "KeywordWhile"
					Case "KeywordWith"
					Case "KeywordYield"
					Case "Identifier"
						currentToken.assigns = True
						' The dotted key is looked up among built-in objects first. A match takes
						' that object's quick info and skips all scope, function and variable
						' bookkeeping, advancing here because Continue While bypasses the end of
						' the loop.
						Dim multiDottedKey As String = Braretix.Win.JavaScript.Language.JavaScriptToken.GetMultiDottedKey(currentToken)

						If JavaScriptEditor.BuiltInObjects.FlatList.ContainsKey(multiDottedKey) Then
							currentToken.QuickInfo = JavaScriptEditor.BuiltInObjects.FlatList(multiDottedKey).HtmlContentProvider
							currentToken = currentToken.NextToken
							Continue While
						End If

						' Scope Ids come from the innermost open brace and parenthesis at this
						' point. A parameter's BlockScopeId is replaced further down.
						If functionScope.Count > 0 Then currentToken.BlockScopeId = functionScope.Peek()
						If funcgroups.Count > 0 Then currentToken.PGroupId = funcgroups.Peek

						' An identifier counts as a function if "function" came just before it, if
						' a "(" token follows it, or if its text is already known as a function.
						' So a call such as foo( also registers foo.
						currentToken.isFunctionDeclaration = bHasFunctionDeclaration OrElse
															(currentToken.NextToken IsNot Nothing AndAlso currentToken.NextToken.TokenText = "(") OrElse
															data.ScriptFunctions.ContainsKey((currentToken.TokenText))
						currentToken.isFunction = currentToken.isFunctionDeclaration

						' Only the first occurrence of a name is stored, so a duplicate name never
						' reaches Dictionary.Add. Functions are keyed by text alone, with no
						' scope.
						If currentToken.isFunctionDeclaration AndAlso Not data.ScriptFunctions.ContainsKey(currentToken.TokenText) Then data.ScriptFunctions.Add(currentToken.TokenText, currentToken)
						currentToken.isFunction = data.ScriptFunctions.ContainsKey(currentToken.TokenText)

						' The function's name arms parameter detection for the identifiers in the
						' following parentheses.
						If bHasFunctionDeclaration Then bGotParameter = True

						' The lookup uses the key computed from the BlockScopeId set above, before
						' any parameter adjustment.
						currentToken.isVariable = (gotDeclaration OrElse (currentToken.NextToken IsNot Nothing AndAlso currentToken.NextToken.isOperator) OrElse (data.ScriptVariables.ContainsKey(currentToken.BlockScopedKey)))
						' For function add(a, b), add sets bGotParameter. At a, the next token is
						' "," rather than "(", and a is not a known function, so isParameter is
						' true. The same holds for b, until ")" clears the flag.
						currentToken.isParameter = (Not currentToken.isFunction) And bGotParameter
						' A later use, such as a inside the body of add, is also a parameter when
						' a stored entry with the same BlockScopedKey is marked as a parameter. A
						' count of zero gives False and any match gives True.
						currentToken.isParameter = currentToken.isParameter Or If(((From t In data.ScriptVariables.Values Where t.BlockScopedKey = currentToken.BlockScopedKey And t.isParameter).Count = 0), False, True)
						If currentToken.isParameter Then
							currentToken.isVariable = True

							' A parameter is moved to the scope of the first "{" after it, the
							' function body. Uses of the name inside that body then share its
							' scope Id.
							Dim bracket = FindTokenForward(currentToken, "OpenCurlyBrace")
							If bracket IsNot Nothing Then
								currentToken.BlockScopeId = bracket.Id
							End If
						End If

						' The key is read only after a parameter's BlockScopeId has moved to the
						' body brace. The first token seen for a key is kept.
						If currentToken.isVariable AndAlso Not data.ScriptVariables.ContainsKey(currentToken.BlockScopedKey) Then data.ScriptVariables.Add(currentToken.BlockScopedKey, currentToken)
						' Both flags reset after every identifier, so a keyword affects only the
						' identifier right after it.
						gotDeclaration = False
						bHasFunctionDeclaration = False

						'build an html content for variable names.
						If currentToken.isFunction Then currentToken.QuickInfo = ProviderHelpers.GetHtmlContent("Function ", currentToken) : Exit Select
						If currentToken.isParameter Then currentToken.QuickInfo = ProviderHelpers.GetHtmlContent("Parameter ", currentToken) : Exit Select
						If currentToken.isVariable Then currentToken.QuickInfo = ProviderHelpers.GetHtmlContent("Variable ", currentToken) : Exit Select

					' Every operator takes quick info from JavaScriptEditor.OperatorsQuickInfo by
					' key. All of them except instanceof, delete and typeof also set assigns.
					Case "OperatorInstanceOf"
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorDelete"
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorTypeOf"
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorUnsignedRightShiftAssignment"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorVoid"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorStrictNotEqual"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorLeftShiftAssignment"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorStrictEqual"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorRightShiftAssignment"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorZeroFillRightShift"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorDecrement"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorNotEqual"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorRemainderAssignment"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorLogicalAND"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorBitwiseAndAssignement"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorMultiplicationAssignment"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorDivisionAssignment"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorBitwiseXorAssignment"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorLogicalOR"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorBitwiseOrAssignment"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorIncrement"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorAdditionAssignment"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorLeftShift"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorLessEqual"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorMinusAssignment"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorEqual"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorGreaterEqual"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorRightShift"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorIn"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorMinus"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorLogicalNOT"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorRemainder"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorBitwiseAND"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorMultiplication"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorComma"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorDivision"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorTernary"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorBitwiseXOR"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorBitwiseOR"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorBitwiseNOT"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorLessThan"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorAddition"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorAssignment"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)
					Case "OperatorGreaterThan"
						currentToken.assigns = True
						currentToken.QuickInfo = JavaScriptEditor.OperatorsQuickInfo(currentToken.Key)

					' Real, integer and hex literals all get the Number type and a "Number" quick
					' info built from the token.
					Case "RealNumber"
						currentToken.assigns = True

						currentToken.QuickInfo = ProviderHelpers.GetHtmlContent("Number", currentToken)
						currentToken.AssignedType = JavaScriptToken.TokenTypeAssignation.Number
					Case "IntegerNumber"
						currentToken.assigns = True
						currentToken.QuickInfo = ProviderHelpers.GetHtmlContent("Number", currentToken)
						currentToken.AssignedType = JavaScriptToken.TokenTypeAssignation.Number
					Case "HexNumber"
						currentToken.assigns = True
						currentToken.QuickInfo = ProviderHelpers.GetHtmlContent("Number", currentToken)
						currentToken.AssignedType = JavaScriptToken.TokenTypeAssignation.Number

					Case "PrimaryString"
					Case "PrimaryStringText"
						' Only the string text tokens carry the String type and quick info. The
						' start, end and escaped delimiter tokens are left unchanged.
						currentToken.assigns = True
						currentToken.AssignedType = JavaScriptToken.TokenTypeAssignation.String
						currentToken.QuickInfo = ProviderHelpers.GetHtmlContent("String", currentToken)

					Case "PrimaryStringStartDelimiter"

					Case "PrimaryStringEndDelimiter"

					Case "PrimaryStringEscapedDelimiter"

					Case "AlertnateString"

					Case "AlternateStringText"
						currentToken.assigns = True
						currentToken.AssignedType = JavaScriptToken.TokenTypeAssignation.String
						currentToken.QuickInfo = ProviderHelpers.GetHtmlContent("String", currentToken)
					Case "AlternateStringStartDelimiter"

					Case "AlternateStringEndDelimiter"

					Case "AlternateStringEscapedDelimiter"

					Case "SingleLineCommentStartDelimiter"

					Case "SingleLineCommentEndDelimiter"

					Case "SingleLineCommentText"

					Case "MultiLineCommentStartDelimiter"

					Case "MultiLineCommentEndDelimiter"

					Case "MultiLineCommentText"

					Case "MultiLineCommentLineTerminator"

					Case "Prompt" : Exit Select
				End Select

				' Shared advance for every branch that does not advance itself. Nothing at the end
				' of the chain stops the loop.
				currentToken = currentToken.NextToken
			End While

			Return data

		End Function

		''' <summary>
		''' Searches from the token after start, not start itself. It returns the first token with
		''' the given key, or Nothing at the end of the chain. start must not be Nothing.
		''' </summary>
		Public Shared Function FindTokenForward(ByVal start As Braretix.Win.JavaScript.Language.JavaScriptToken, ByVal key As String) As Braretix.Win.JavaScript.Language.JavaScriptToken
			Dim findToken As Braretix.Win.JavaScript.Language.JavaScriptToken = start.NextToken
			While findToken IsNot Nothing
				If findToken.Key = key Then Return findToken
				findToken = findToken.NextToken
			End While

			' The loop exits only when findToken is Nothing, so this returns Nothing.
			Return findToken
		End Function

		''' <summary>
		''' Mirror of FindTokenForward. It walks PreviousToken from the token before start and
		''' returns Nothing when no earlier token has the key.
		''' </summary>
		Public Shared Function FindTokenBackward(ByVal start As Braretix.Win.JavaScript.Language.JavaScriptToken, ByVal key As String) As Braretix.Win.JavaScript.Language.JavaScriptToken
			Dim findToken As Braretix.Win.JavaScript.Language.JavaScriptToken = start.PreviousToken
			While findToken IsNot Nothing
				If findToken.Key = key Then Return findToken
				findToken = findToken.PreviousToken
			End While

			Return findToken
		End Function

		Private Sub SetRightVariable(ByVal token As Braretix.Win.JavaScript.Language.JavaScriptToken)
			If token.NextToken IsNot Nothing Then
				Select Case token.NextToken.Key
					Case "Identifier" : Exit Select
				End Select
			End If
		End Sub

		''' <summary>
		''' Marks the token just before token as a variable when it is an identifier. Any other key,
		''' or no previous token, leaves everything unchanged.
		''' </summary>
		Private Sub SetLeftVariable(ByVal token As Braretix.Win.JavaScript.Language.JavaScriptToken)
			If token.PreviousToken IsNot Nothing Then
				Select Case token.PreviousToken.Key
					Case "Identifier"
						token.PreviousToken.isVariable = True
						Exit Select
				End Select
			End If
		End Sub
	End Class
End Namespace
