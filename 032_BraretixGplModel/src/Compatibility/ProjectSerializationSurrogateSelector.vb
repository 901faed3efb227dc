' Supplies serialization surrogates from a table shared by every instance and passes types it does
' not hold down a chain of selectors. AddSurrogate fills the table, and GetSurrogate looks there
' first before delegating to the selector set by ChainSelector.
Imports System
Imports System.Collections.Generic
Imports System.Runtime.Serialization

Namespace Compatibility

    Public Class ProjectSerializationSurrogateSelector
        Implements ISurrogateSelector

        ''' <summary>
        ''' Keyed by exact Type, so a registration for a base class does not cover derived classes.
        ''' </summary>
        Private Shared _Surrogates As Dictionary(Of Type, ISerializationSurrogate)
        Shared Sub New()

            ProjectSerializationSurrogateSelector._Surrogates = New Dictionary(Of Type, ISerializationSurrogate)

        End Sub

        Private m_NextSelector As ISurrogateSelector

        Public Sub ChainSelector(selector As ISurrogateSelector) Implements ISurrogateSelector.ChainSelector
            Me.m_NextSelector = selector
        End Sub

        Public Function GetNextSelector() As ISurrogateSelector Implements ISurrogateSelector.GetNextSelector
            Return Me.m_NextSelector
        End Function

        ''' <summary>
        ''' On a hit, selector is set to this instance; otherwise the next selector sets it, or it
        ''' is set to Nothing when the chain ends here.
        ''' </summary>
        Public Function GetSurrogate(type As Type, context As StreamingContext, ByRef selector As ISurrogateSelector) As ISerializationSurrogate Implements ISurrogateSelector.GetSurrogate
            If (ProjectSerializationSurrogateSelector._Surrogates.ContainsKey(type)) Then
                selector = Me
                Return ProjectSerializationSurrogateSelector._Surrogates(type)
            ElseIf (Me.m_NextSelector IsNot Nothing) Then
                Return Me.m_NextSelector.GetSurrogate(type, context, selector)
            Else
                selector = Nothing
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Dictionary.Add throws ArgumentException if fromType is already registered, so each type
        ''' can be added only once.
        ''' </summary>
        Public Shared Sub AddSurrogate(fromType As Type, surrogate As ISerializationSurrogate)
            ProjectSerializationSurrogateSelector._Surrogates.Add(fromType, surrogate)
        End Sub

    End Class
End Namespace
