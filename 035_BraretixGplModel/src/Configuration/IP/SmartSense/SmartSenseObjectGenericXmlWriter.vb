' Provides an abstract generic XML writer base whose type-name resolver also registers names read
' from the executing assembly. It reuses the base resolver when there is one and creates a new one
' otherwise.
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports System.Reflection

Namespace Configuration.IP.SmartSense
  Public MustInherit Class SmartSenseObjectGenericXmlWriter(Of T)
    Inherits GenericXmlWriter(Of T)

    Protected Overrides ReadOnly Property DefaultXmlTypeNameResolver() As XmlTypeNameResolver
      Get
        Dim resolver As XmlTypeNameResolver = MyBase.DefaultXmlTypeNameResolver
        If resolver Is Nothing Then
          resolver = New XmlTypeNameResolver
        End If
        resolver.ReadFromAssembly(System.Reflection.Assembly.GetExecutingAssembly)

        Return resolver
      End Get
    End Property

    Protected Sub New()
      MyBase.New()
    End Sub
  End Class

End Namespace
