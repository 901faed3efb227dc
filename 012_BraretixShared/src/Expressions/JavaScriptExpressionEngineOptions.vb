' Holds the mutable list of assemblies that the JavaScript engine opens to scripts through CLR
' interop. The list is read whenever an engine is built.
Imports System.Reflection

Namespace Expressions
Public Class JavaScriptExpressionEngineOptions
#Region "Private members"
    Private m_AccessibleAssemblies As New List(Of Assembly)
#End Region

#Region "Public properties"
    Public ReadOnly Property AccessibleAssemblies As List(Of Assembly)
        Get
            Return m_AccessibleAssemblies
        End Get
    End Property
#End Region
End Class
End Namespace
