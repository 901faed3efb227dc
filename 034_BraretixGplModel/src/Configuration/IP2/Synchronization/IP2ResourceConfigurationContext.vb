' Wraps one ResourceUsageInfo as a configuration context with no children. The constructor stores
' the resource, and Name reads it on every call to build a display label from the resource's
' default display name and its own name. InnerContexts always reports an empty set, so this
' context is always a leaf.
Imports System.Collections.ObjectModel
Imports Braretix.Gpl.Model.Configuration.IP2

Namespace Configuration.IP2.Synchronization
    Public Class IP2ResourceConfigurationContext
        Implements IIP2ConfigurationContext

        ''' <summary>
        ''' Assigned only in the constructor and never reassigned in this class, so every read of
        ''' Name uses the same instance.
        ''' </summary>
        Private _Resource As ResourceUsageInfo
        Public ReadOnly Property Resource As ResourceUsageInfo
            Get
                Return _Resource
            End Get
        End Property

        Public ReadOnly Property Name As String Implements IIP2ConfigurationContext.Name
            Get
                ' Resource must be non-null here; the constructor does not check it.
                Dim defaultName As String = Resource.GetDefaultNameToDisplay()
                Dim resourceName As String = Resource.Name

                ' Ordinal and case-sensitive. Equal names show once, e.g. "AI 1"; otherwise both
                ' are shown, e.g. "AI 1 (Lobby Temp)".
                If String.Equals(defaultName, resourceName) Then
                    Return defaultName
                Else
                    Return String.Format("{0} ({1})", defaultName, resourceName)
                End If
            End Get
        End Property

        Public ReadOnly Property InnerContexts As ReadOnlyCollection(Of IIP2ConfigurationContext) Implements IIP2ConfigurationContext.InnerContexts
            Get
                ' Builds a new empty collection on every call.
                Return New ReadOnlyCollection(Of IIP2ConfigurationContext)(New List(Of IIP2ConfigurationContext))
            End Get
        End Property

        Public Sub New(ByVal resource As ResourceUsageInfo)
            MyBase.New()
            _Resource = resource
        End Sub

    End Class

End Namespace
