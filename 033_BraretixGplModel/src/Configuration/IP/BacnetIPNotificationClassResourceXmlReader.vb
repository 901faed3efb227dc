Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Configuration.IP
  ''' <summary>
  ''' Lecteur de <see cref="BacnetIPNotificationClassResource"/> au format XML.
  ''' </summary>
  Public Class BacnetIPNotificationClassResourceXmlReader
    Inherits BacnetIPObjectResourceXmlReader

#Region " Construction / destruction "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 	Initialise une nouvelle instance de la classe <see cref="BacnetIPNotificationClassResourceXmlReader"/>.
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
    Public Overloads Property ObjectToRead() As BacnetIPNotificationClassResource
      Get
        ' Throws InvalidCastException if the base object is of another type. CanRead limits the
        ' reader to notification classes and their subclasses.
        Return CType(MyBase.ObjectToRead, BacnetIPNotificationClassResource)
      End Get
      Set(ByVal value As BacnetIPNotificationClassResource)
        MyBase.ObjectToRead = value
      End Set
    End Property


    ''' <summary>
    ''' No property is read specially here; the base object reader handles every property.
    ''' </summary>
    Public Overrides Function CanRead(objectType As System.Type) As Boolean
      Return GetType(BacnetIPNotificationClassResource).IsAssignableFrom(objectType)
    End Function

  End Class
End Namespace
