Namespace JavaScript.Language
  Public Class JavaScriptParseData
    Inherits List(Of JavaScriptToken)
    Implements ActiproSoftware.Text.Parsing.IParseData


    Public Sub New()

      ' Both dictionaries are created here, so ScriptFunctions and ScriptVariables never return
      ' Nothing.
      m_ScriptVariables = New Dictionary(Of String, JavaScriptToken)
      m_ScriptFunctions = New Dictionary(Of String, JavaScriptToken)

    End Sub
    ''' <summary>
    ''' Add a new token to Tokens list
    ''' </summary>
    ''' <param name="token">Token to add</param>
    Public Overloads Function Add(ByVal token As JavaScriptToken) As JavaScriptToken

      ' No duplicate check is made; the same token passed in is returned.
      MyBase.Add(token)
      Return token

    End Function
    ''' <summary>
    ''' Check if a token already exist in the tokens list
    ''' </summary>
    ''' <param name="token">The token tu test if it exists</param>
    ''' <returns>Boolean True is exist</returns>
    Public Overloads Function Contains(ByVal token As JavaScriptToken) As Boolean

      Return MyBase.Contains(token)

    End Function
    ''' <summary>
    ''' Check if a token already exist in the tokens list
    ''' </summary>
    ''' <remarks>Method used to check if token could be deleted</remarks>
    ''' <param name="token">The token to test if it exists</param>
    ''' <returns>Boolean True is exist</returns>
    Public Overloads Function Contains(ByVal token As ActiproSoftware.Text.Lexing.IToken) As Boolean

      ' Matches on Id alone, so this is True when any token of the same kind exists anywhere in
      ' the list, whatever its position. An empty list gives False.
      Return Me.Where(Function(t) t.Id = token.Id).Count > 0

    End Function
    Public Function GetToken(ByVal token As ActiproSoftware.Text.Lexing.IToken) As JavaScriptToken

      ' Unlike Contains, both Id and StartOffset must match. Returns Nothing when no token
      ' matches, and the first in list order when several do.
      Return Me.Where(Function(t) t.Id = token.Id AndAlso t.StartOffset = token.StartOffset).FirstOrDefault

    End Function

    Private m_ScriptFunctions As Dictionary(Of String, JavaScriptToken)
    Private m_ScriptVariables As Dictionary(Of String, JavaScriptToken)

    ''' <summary>
    ''' Functions found in the JavaScript code
    ''' </summary>
    Public ReadOnly Property ScriptFunctions() As Dictionary(Of String, JavaScriptToken)
      Get
        Return m_ScriptFunctions
      End Get
    End Property

    ''' <summary>
    ''' Variables found in the JavaScript code
    ''' </summary>
    Public ReadOnly Property ScriptVariables() As Dictionary(Of String, JavaScriptToken)
      Get
        Return m_ScriptVariables
      End Get
    End Property

  End Class
End Namespace
