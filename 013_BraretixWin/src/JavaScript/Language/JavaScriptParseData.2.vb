Imports System.Collections.Generic
Imports ActiproSoftware.Text.Lexing
Imports ActiproSoftware.Text.Parsing
Imports ActiproSoftware.Text

Namespace JavaScript.Language
	
	''' <summary>Represents data that resulted from a JavaScript parse.</summary>
	Partial Public Class JavaScriptParseData
		    Inherits List(Of JavaScriptToken)
		    Implements IParseData
		
	    ''' <summary>
	    ''' The properties below hand out these same dictionaries, so callers change them directly.
	    ''' Keys are names compared case-sensitively, so one name maps to one token.
	    ''' </summary>
	    Private m_ScriptVariables As New Dictionary(Of String, JavaScriptToken)
        Private m_ScriptFunctions As New Dictionary(Of String, JavaScriptToken)
		
		''' <summary>Initializes a new instance of the <c>JavaScriptParseData</c> class.</summary>
		Public Sub New()
        End Sub
				
		''' <summary>Adds a token node to the parse nodes.</summary>
		''' <param name="token">The token to add.</param>
		''' <returns>The token.</returns>
		''' <exception cref="ArgumentNullException">The <paramref name="token"/> argument is a <see langword="null"/> reference (<see langword="Nothing"/> in Visual Basic).</exception>
        Public Function Add(ByVal token As JavaScriptToken) As JavaScriptToken
            ' Returns the token so a caller can add it and keep it in one expression.
            MyBase.Add(token)
            Return token
        End Function

        ''' <summary>Gets the value indicating whether the node list contains a specific node.</summary>
        ''' <param name="token">The token node to locate.</param>
        ''' <returns><see langword="True"/> if the parse data contains the specific node; otherwise, <see langword="False"/>.</returns>
        Public Overloads Function Contains(ByVal token As JavaScriptToken) As Boolean
            ' Matches this exact token through List.Contains, not any token of the same type.
            Return MyBase.Contains(token)
        End Function
        ''' <summary>Gets the value indicating whether the node list has any token nodes from a specific token type.</summary>
        ''' <param name="token">The token to check.</param>
        ''' <returns><see langword="True"/> if the parse data contains a token of the specified type; otherwise, <see langword="False"/>.</returns>
        Public Overloads Function Contains(ByVal token As IToken) As Boolean
            ' Matches on Id only, so any token of that type anywhere in the list counts.
            Return (From t As JavaScriptToken In Me Where t.Id = token.Id).Count() > 0
        End Function

        ''' <summary>Gets the first token node from a specific token type, if any exists.</summary>
        ''' <param name="token">The token to check.</param>
        ''' <returns>The token if found; otherwise <see langword="Nothing"/> (<see langword="null"/> in C#).</returns>
        Public Function GetToken(ByVal token As IToken) As JavaScriptToken
            ' Id and StartOffset must both match. The first match in list order is returned, or
            ' Nothing if none.
            Return (From t As JavaScriptToken In Me Where t.Id = token.Id AndAlso t.StartOffset = token.StartOffset).FirstOrDefault()
        End Function

        Public ReadOnly Property ScriptFunctions() As Dictionary(Of String, JavaScriptToken)
            Get
                Return Me.m_ScriptFunctions
            End Get
        End Property

        Public ReadOnly Property ScriptVariables() As Dictionary(Of String, JavaScriptToken)
            Get
                Return Me.m_ScriptVariables
            End Get
        End Property

    End Class
	
End Namespace
