' Holds the component types that can be created, collected from an assembly by reflection. A type
' is added only when it is a concrete class assignable to SmartSenseLayoutComponent, its full name
' matches the VB Like pattern, and it is not already listed.
Imports Braretix.Shared.Tools

Public Class SmartSenseLayoutComponentTypeCollection
    Inherits List(Of Type)

#Region "Public Methods"

    Public Sub AddFromAssembly(asm As Reflection.Assembly)
        AddFromAssembly(asm, "*")
    End Sub

    Public Sub AddFromAssembly(asm As Reflection.Assembly, namespaceFilter As String)
        For Each candid As Type In ReflectionTools.GetAssemblyLoadableTypes(asm)
            If candid.FullName Like namespaceFilter AndAlso
               candid.IsClass AndAlso
               Not candid.IsAbstract AndAlso
               Not Contains(candid) AndAlso
               GetType(SmartSenseLayoutComponent).IsAssignableFrom(candid) Then
                Add(candid)
            End If
        Next
    End Sub

#End Region

End Class
