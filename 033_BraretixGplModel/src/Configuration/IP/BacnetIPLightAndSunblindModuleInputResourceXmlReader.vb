' Reads light and sunblind module input resources from XML through the BACnet IP object reader. It
' adds only a typed view of the object being read and a type check.
Imports Braretix.Gpl.Model.Configuration.Common

Namespace Configuration.IP

    Public Class BacnetIPLightAndSunblindModuleInputResourceXmlReader
        Inherits BacnetIPObjectResourceXmlReader

        Public Overloads Property ObjectToRead() As BacnetIPLightAndSunblindModuleInputResource
            Get
                Return DirectCast(MyBase.ObjectToRead, BacnetIPLightAndSunblindModuleInputResource)
            End Get
            Set(value As BacnetIPLightAndSunblindModuleInputResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        ''' <summary>
        ''' True for this resource type and for any type derived from it.
        ''' </summary>
        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(BacnetIPLightAndSunblindModuleInputResource).IsAssignableFrom(objectType)
        End Function

    End Class

End Namespace
