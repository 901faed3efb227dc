' Holds the tokens of a JavaScript document as the parse data the editor framework expects, along
' with two name-keyed lookup tables for functions and global variables. Tokens are matched by Id,
' and by Id plus StartOffset when one specific token is wanted.
#Region " Imports "

Imports System.Collections.Generic
Imports ActiproSoftware.Text
Imports ActiproSoftware.Text.Lexing
Imports ActiproSoftware.Text.Parsing

#End Region

Namespace JavaScript.Language

  Public Class JavaScriptParseData
    Inherits List(Of JavaScriptToken)
    Implements IParseData

#Region " Fields "

    ' Associate global variables with their token
    Private m_ScriptVariables As New Dictionary(Of String, JavaScriptToken)
    ' Associate function names with their token
    Private m_ScriptFunctions As New Dictionary(Of String, JavaScriptToken)

#End Region

#Region " Methods "

    ''' <summary>
    ''' Returns the same token it stored, so a caller can add it and keep using it in one
    ''' expression.
    ''' </summary>
    Public Function Add(token As JavaScript.Language.JavaScriptToken) As JavaScript.Language.JavaScriptToken

      MyBase.Add(token)

      Return token

    End Function

    Public Overloads Function Contains(token As JavaScriptToken) As Boolean

      Return MyBase.Contains(token)

    End Function

    Public Overloads Function Contains(token As IToken) As Boolean

      ' Compares Id alone, so any token of that kind counts wherever it sits; an empty list gives
      ' False.
      Return Me.Where(Function(t) t.Id = token.Id).Count > 0

    End Function

    Public Function GetToken(token As ActiproSoftware.Text.Lexing.IToken) As JavaScriptToken

      ' Id plus StartOffset picks out one token; the first match in list order wins, and Nothing
      ' comes back when none match.
      Return Me.Where(Function(t) t.Id = token.Id AndAlso t.StartOffset = token.StartOffset).FirstOrDefault

    End Function

#End Region

#Region " Properties "

    ''' <summary>
    ''' Hands out the dictionary itself, so callers fill and read the shared table directly.
    ''' </summary>
    Public ReadOnly Property ScriptFunctions As Dictionary(Of String, JavaScriptToken)
      Get
        Return Me.m_ScriptFunctions
      End Get
    End Property
    Public ReadOnly Property ScriptVariables As Dictionary(Of String, JavaScriptToken)
      Get
        Return Me.m_ScriptVariables
      End Get
    End Property

#End Region

  End Class

End Namespace
