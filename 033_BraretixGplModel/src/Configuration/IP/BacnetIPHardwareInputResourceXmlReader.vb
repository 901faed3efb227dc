' Reads hardware input resources through the object resource reader. While the input is
' interpreted as digital, properties that still have no value are left unread.
Imports Braretix.Shared.Properties
Imports System.Xml


Namespace Configuration.IP
Public Class BacnetIPHardwareInputResourceXmlReader
    Inherits BacnetIPObjectResourceXmlReader

    Public Overloads Property ObjectToRead As BacnetIPHardwareInputResource
        Get
            Return MyBase.ObjectToRead
        End Get
        Set(value As BacnetIPHardwareInputResource)
            MyBase.ObjectToRead = value
        End Set
    End Property

    Public Overrides Function CanRead(objectType As Type) As Boolean
        Return GetType(BacnetIPHardwareInputResource).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub ReadPropertyFromXmlNode(prop As ObjectProperty, parentNode As XmlNode)
        ' The base read runs for any interpretation other than Digital, or when the property
        ' already holds a value. A Digital input's properties that are Nothing stay Nothing.
        If ObjectToRead.SignalInterpretation.Value <> BacnetIPInputSignalInterpretation.Digital OrElse prop.Value IsNot Nothing Then
            MyBase.ReadPropertyFromXmlNode(prop, parentNode)
        End If
    End Sub
End Class
End Namespace
