' Base writer for BLE elements. It starts from the inherited type-name resolver, or a new one when
' there is none, and adds the executing assembly every time the resolver is requested.
Imports Braretix.Shared.Properties

Namespace Configuration.Common.BLE
  Public Class BLEElementXmlWriter
    Inherits ComponentXmlWriter

    Protected Overrides ReadOnly Property DefaultXmlTypeNameResolver As XmlTypeNameResolver
      Get
        Dim resolver = MyBase.DefaultXmlTypeNameResolver
        If resolver Is Nothing Then
          resolver = New XmlTypeNameResolver
        End If
        resolver.ReadFromAssembly(System.Reflection.Assembly.GetExecutingAssembly)
        Return resolver
      End Get
    End Property
  End Class
End Namespace
