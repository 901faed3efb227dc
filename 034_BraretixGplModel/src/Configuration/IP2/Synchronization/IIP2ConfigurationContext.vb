' Describes a named context that nests child contexts of the same type, forming a tree.
Imports System.Collections.ObjectModel

Namespace Configuration.IP2.Synchronization
    Public Interface IIP2ConfigurationContext

        ReadOnly Property Name As String

        ReadOnly Property InnerContexts As ReadOnlyCollection(Of IIP2ConfigurationContext)

    End Interface

End Namespace
