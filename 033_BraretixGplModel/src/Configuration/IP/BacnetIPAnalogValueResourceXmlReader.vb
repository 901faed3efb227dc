' Narrows the shared BACnet/IP value-resource XML reader to analog value resources. It adds no
' reading logic of its own, so the inherited reader reads every property. The typed ObjectToRead
' property and CanRead restrict it to BacnetIPAnalogValueResource and its subclasses, and the
' class attribute names the provider that supplies its XML attributes.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Configuration.IP
  <ObjectAttributeProvider(GetType(BacnetIPAnalogValueResourceXmlAttributeProvider))>
  Public Class BacnetIPAnalogValueResourceXmlReader
    Inherits BacnetIPObjectValueResourceXmlReader

#Region " Construction / destruction "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 	Initialise une nouvelle instance de la classe <see cref="BacnetIPAnalogValueResourceXmlReader"/>.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Sub New()
      MyBase.New()
    End Sub

#End Region


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 	L'objet que la classe doit lire depuis un fichier XML.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Overloads Property ObjectToRead() As BacnetIPAnalogValueResource
      Get
        ' Shadows the base property with a typed view; CType raises InvalidCastException if the
        ' base holds an object that is not a BacnetIPAnalogValueResource, and passes Nothing
        ' through as Nothing.
        Return CType(MyBase.ObjectToRead, BacnetIPAnalogValueResource)
      End Get
      Set(ByVal value As BacnetIPAnalogValueResource)
        MyBase.ObjectToRead = value
      End Set
    End Property


    Public Overrides Function CanRead(objectType As System.Type) As Boolean
      Return GetType(BacnetIPAnalogValueResource).IsAssignableFrom(objectType)
    End Function


  End Class
End Namespace
