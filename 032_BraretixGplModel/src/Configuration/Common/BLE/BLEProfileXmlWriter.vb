' Holds the XML collection writer that BLEProfileCollection names by attribute, along with the
' reader and writer that BLEProfile names. Beyond their base classes, each adds only a type-name
' resolver that also covers this assembly. The profile reader and writer also narrow their object
' property to BLEProfile and limit CanRead and CanWrite to that type and its subclasses.
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml
Imports System.Reflection

Namespace Configuration.Common.BLE
  Public Class BLEProfileCollectionXmlWriter
    Inherits GenericCollectionXmlWriter(Of BLEProfile)

    ''' <summary>
    ''' Starts from the base resolver, or a new one when the base returns Nothing. It then calls
    ''' ReadFromAssembly with the executing assembly on every get.
    ''' </summary>
    Protected Overrides ReadOnly Property DefaultXmlTypeNameResolver As XmlTypeNameResolver
      Get
        Dim resolver = MyBase.DefaultXmlTypeNameResolver
        If resolver Is Nothing Then
          resolver = New XmlTypeNameResolver
        End If
        resolver.ReadFromAssembly(Assembly.GetExecutingAssembly)
        Return resolver
      End Get
    End Property
  End Class

  Public Class BLEProfileXmlReader
    Inherits ComponentXmlReader

    ''' <summary>
    ''' Narrows ObjectToRead to BLEProfile, so the setter accepts only profiles.
    ''' </summary>
    Public Overloads Property ObjectToRead As BLEProfile
      Get
        Return DirectCast(MyBase.ObjectToRead, BLEProfile)
      End Get
      Set(value As BLEProfile)
        MyBase.ObjectToRead = value
      End Set
    End Property

    Protected Overrides ReadOnly Property DefaultXmlTypeNameResolver As XmlTypeNameResolver
      Get
        Dim resolver = MyBase.DefaultXmlTypeNameResolver
        If resolver Is Nothing Then
          resolver = New XmlTypeNameResolver
        End If
        resolver.ReadFromAssembly(Assembly.GetExecutingAssembly)
        Return resolver
      End Get
    End Property

    ''' <summary>
    ''' True for BLEProfile and any derived type, matching the ObjectXmlReader attribute on
    ''' BLEProfile.
    ''' </summary>
    Public Overrides Function CanRead(objectType As Type) As Boolean
      Return GetType(BLEProfile).IsAssignableFrom(objectType)
    End Function
  End Class

  Public Class BLEProfileXmlWriter
    Inherits ComponentXmlWriter

    Public Overloads Property ObjectToWrite As BLEProfile
      Get
        Return DirectCast(MyBase.ObjectToWrite, BLEProfile)
      End Get
      Set(value As BLEProfile)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    Protected Overrides ReadOnly Property DefaultXmlTypeNameResolver As XmlTypeNameResolver
      Get
        Dim resolver = MyBase.DefaultXmlTypeNameResolver
        If resolver Is Nothing Then
          resolver = New XmlTypeNameResolver
        End If
        resolver.ReadFromAssembly(Assembly.GetExecutingAssembly)
        Return resolver
      End Get
    End Property

    ''' <summary>
    ''' True for BLEProfile and any derived type, matching its ObjectXmlWriter attribute.
    ''' </summary>
    Public Overrides Function CanWrite(objectType As Type) As Boolean
      Return GetType(BLEProfile).IsAssignableFrom(objectType)
    End Function
  End Class
End Namespace
