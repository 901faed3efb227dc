' Lets the xml reading framework pick a reader for multi-sensor BACnet IP object resources.
' CanRead accepts that type and its subclasses, and ObjectToRead shows the base reader's object as
' that type.
Namespace Configuration.IP

  ''' <summary>
  '''   Reads a serialized <see cref="BacnetIPMultiSensorObjectResource"/>.
  ''' </summary>
  Public Class BacnetIPMultiSensorObjectResourceXmlReader
    Inherits BacnetIPObjectResourceXmlReader

#Region "Public properties"

    ''' <summary>
    ''' Typed view over the base property. The getter casts with CType, so if the base holds an
    ''' object of an unrelated type, it throws InvalidCastException.
    ''' </summary>
    Public Property ObjectToRead() As BacnetIPMultiSensorObjectResource
      Get
        Return CType(MyBase.ObjectToRead, BacnetIPMultiSensorObjectResource)
      End Get
      Set(ByVal value As BacnetIPMultiSensorObjectResource)
        MyBase.ObjectToRead = value
      End Set
    End Property

#End Region

#Region "Base class"

    ''' <summary>
    ''' IsAssignableFrom is true for the exact type and for any derived type, so subclasses go
    ''' through this reader too.
    ''' </summary>
    Public Overrides Function CanRead(ByVal objectType As Type) As Boolean
      Return GetType(BacnetIPMultiSensorObjectResource).IsAssignableFrom(objectType)
    End Function


#End Region

  End Class

End Namespace
