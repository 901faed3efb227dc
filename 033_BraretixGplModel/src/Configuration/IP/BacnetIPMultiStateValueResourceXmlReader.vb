' Narrows the shared BACnet/IP value-resource XML reader to multi-state value resources. No
' property gets special handling, so the inherited reader does all the reading, and CanRead
' accepts BacnetIPMultiStateValueResource and any subclass.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Configuration.IP
  Public Class BacnetIPMultiStateValueResourceXmlReader
    Inherits BacnetIPObjectValueResourceXmlReader

#Region " Construction / destruction "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 	Initialise une nouvelle instance de la classe <see cref="BacnetIPMultiStateValueResourceXmlReader"/>.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Sub New()
      MyBase.New()
    End Sub

#End Region

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 	L'objet que la classe doit lire depuis un fichier XML.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Overloads Property ObjectToRead() As BacnetIPMultiStateValueResource
      Get
        ' Shadowing typed view of the base object; CType throws InvalidCastException when the base
        ' holds some other resource type.
        Return CType(MyBase.ObjectToRead, BacnetIPMultiStateValueResource)
      End Get
      Set(ByVal value As BacnetIPMultiStateValueResource)
        MyBase.ObjectToRead = value
      End Set
    End Property


    Public Overrides Function CanRead(objectType As System.Type) As Boolean
      ' IsAssignableFrom returns True for the type itself and for derived types, and False for
      ' unrelated ones.
      Return GetType(BacnetIPMultiStateValueResource).IsAssignableFrom(objectType)
    End Function

  End Class
End Namespace
