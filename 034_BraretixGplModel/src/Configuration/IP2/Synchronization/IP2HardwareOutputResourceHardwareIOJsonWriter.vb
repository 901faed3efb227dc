' Holds two synchronization writers, one for floating output resources and one for hardware output
' resources, each registered through its own attribute provider. Both refuse every property and
' write no description, so their JSON holds only what the IPResourceJsonWriter base writes outside
' those two steps.
Imports CFGIP = Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization

    ''' <summary>
    ''' Represent a JSON writer for <seealso cref="IP2BacnetFloatingOutputResource"/> to be used in Synchronization
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2FloatingOutputResourceJsonAttributeProvider))>
    Public Class IP2FloatingOutputResourceHardwareIOModuleJsonWriter : Inherits IPResourceJsonWriter

        ''' <inheritdoc cref="JsonObjectWriterBase.ObjectToWrite" />
        Public Overloads Property ObjectToWrite As IP2BacnetFloatingOutputResource
            Get
                Return CType(MyBase.ObjectToWrite, IP2BacnetFloatingOutputResource)
            End Get
            Set(value As IP2BacnetFloatingOutputResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        ''' <inheritdoc cref="JsonObjectWriterBase.CanWrite" />
        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2BacnetFloatingOutputResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Returning False for every property keeps all resource properties out of the output.
        ''' </summary>
        Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Left empty so that no description is written.
        ''' </summary>
        Protected Overrides Sub WriteDescriptionToJObject(node As Newtonsoft.Json.Linq.JContainer)
        End Sub

    End Class

    ''' <summary>
    ''' Represent a JSON writer for <seealso cref="IP2BacnetHardwareOutputResource"/> to be used in Synchronization
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2HardwareOutputResourceJsonAttributeProvider))>
    Public Class IP2HardwareOutputResourceHardwareIOModuleJsonWriter : Inherits IPResourceJsonWriter

        ''' <inheritdoc cref="JsonObjectWriterBase.ObjectToWrite" />
        Public Overloads Property ObjectToWrite As IP2BacnetHardwareOutputResource
            Get
                Return CType(MyBase.ObjectToWrite, IP2BacnetHardwareOutputResource)
            End Get
            Set(value As IP2BacnetHardwareOutputResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        ''' <inheritdoc cref="JsonObjectWriterBase.CanWrite" />
        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2BacnetHardwareOutputResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Every property is refused, the same as in the floating output writer.
        ''' </summary>
        Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Left empty so that the description is omitted from the output.
        ''' </summary>
        Protected Overrides Sub WriteDescriptionToJObject(node As Newtonsoft.Json.Linq.JContainer)
        End Sub

    End Class

End Namespace
