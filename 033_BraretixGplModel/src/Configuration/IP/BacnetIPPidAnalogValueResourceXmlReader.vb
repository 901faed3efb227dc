' Reads PID analog value resources through all of the object value reader's steps, only narrowing
' the type of ObjectToRead to the PID analog value resource.
Namespace Configuration.IP
    Public Class BacnetIPPidAnalogValueResourceXmlReader
        Inherits BacnetIPObjectValueResourceXmlReader

        Public Shadows Property ObjectToRead As BacnetIPPidAnalogValueResource
            Get
                Return MyBase.ObjectToRead
            End Get
            Set(value As BacnetIPPidAnalogValueResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            ' Derived types also pass.
            Return GetType(BacnetIPPidAnalogValueResource).IsAssignableFrom(objectType)
        End Function
    End Class
End Namespace
